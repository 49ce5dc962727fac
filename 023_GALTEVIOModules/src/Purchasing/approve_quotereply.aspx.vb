' Lets a vendor enter and submit prices for a quote reply. It loads the quote header and the
' reply, shows each quote detail line with editable unit cost and total cost inputs, and saves
' them back on postback. Page_Load drives the flow: GetQuoteInfo and GetData load state from the
' query-string keys, and on postback ReadForm restores the keys from hidden fields. Update then
' writes each valid detail line through sptQuoteReplyDetailUpdate, and UpdateStatus moves the
' reply to status 2, or to 3 for MarkCompleted, after which SendEmail sends mail and the window
' closes. Quotes with MultipleQty above 0 are rendered by RenderMultipleQuotes and
' FormatCostMultiple with up to six priced options per line; other quotes are bound to the DtlList
' grid. Both layouts name their inputs UnitCost{n}_{QuoteDetailKey}, TotalCost{n}_{QuoteDetailKey}
' and {QuoteDetailKey}_Comments, which are the names Update reads back.
Imports System.Text
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Purchasing
''' <summary>
''' Page state lives in the prefixed fields below, and GetQuoteInfo and GetData refill them on every
''' request before any postback handling.
''' </summary>
Public Class approve_quotereply
    Inherits GALTEVIO.Framework.ReportPage

    Private msSort As String = ""

    'Page Members
    Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' GetDetailList binds this grid only for single-quantity quotes; for MultipleQty quotes it
    ''' stays unbound and RenderMultipleQuotes builds the HTML instead.
    ''' </summary>
    Protected WithEvents DtlList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Attachments on the quote itself, looked up under the entity "Quotes" and bound by
    ''' GetAttachments.
    ''' </summary>
    Protected WithEvents AttList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Attachments on this reply, looked up under the entity "QuoteReply"; GetReplyAttachments
    ''' hands it QuoteReplyKey and QuoteKey as page variables.
    ''' </summary>
    Protected WithEvents ReplyAttList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Spec sheets linked to the quote; it is bound only when sptSpecSheetLinkGetList returns rows.
    ''' </summary>
    Protected SpecList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Set from the query string in Page_Load, then replaced by GetData from the reply row, and on
    ''' postback replaced again by ReadForm from the hidden QuoteKey field; GetQuoteInfo has already
    ''' run with the query-string value by then.
    ''' </summary>
    Protected mlQuoteKey As Long
    Protected mlQuoteNumber As Long
    Protected miQuoteStatus As Integer
    Protected mlVendorKey As Long
    ''' <summary>
    ''' Identifies the reply being edited; GetData, Update, UpdateStatus and GetReplyAttachments all
    ''' key on it, and Page_Load echoes it into a hidden field so that postbacks keep it.
    ''' </summary>
    Protected mlQuoteReplyKey As Long
    Protected mlQuoteReplyNumber As Long
    Protected mlCustomFieldKey As Long
    ''' <summary>
    ''' Consulted only when the quote has no CustomFieldKey, to find a header field set through the
    ''' purchase order type.
    ''' </summary>
    Protected mlPurchaseOrderTypeKey As Long
    Protected msSubject As String
    Protected mdteQuoteDate As String
    Protected mdteDueDate As String
    Protected msDescription As String
    Protected msSpecialComments As String
    ''' <summary>
    ''' Holds 1, 2 or 3 as mapped by GetStatusString; UpdateStatus keeps it in step with the
    ''' database, so the button test in Page_Load sees the new value within the same request.
    ''' </summary>
    Protected mlQuoteReplyStatus As Long
    Protected msStatusName As String
    Protected msVendorName As String
    ''' <summary>
    ''' Recipient of the completion email, taken from the reply row by GetData.
    ''' </summary>
    Protected msEmail As String
    Protected mRowQuote As DataRow
    Protected msProjectName As String
    Protected msProjectNumber As String
    ''' <summary>
    ''' Built by GetQuoteInfo from the project number and name; it stays empty when both are blank,
    ''' and then the email keeps its plain subject.
    ''' </summary>
    Protected msFullProjectName As String = ""
    ''' <summary>
    ''' mbHasAttachments, mbHasDetail and mbHasSpecs start False; GetAttachments, GetQuoteInfo (when
    ''' DetailCount is above 0) and GetSpecList set them True when their lookups find rows.
    ''' </summary>
    Protected mbHasAttachments As Boolean = False
    Protected mbHasReplyAttachments As Boolean = False
    Protected mbHasDetail As Boolean = False
    Protected mbHasSpecs As Boolean = False
    ''' <summary>
    ''' Header custom fields rendered for display near the end of Page_Load.
    ''' </summary>
    Protected msCustomFields As String
    ''' <summary>
    ''' Shared custom-field renderer for the quote header; FormatFooterMultiple also reuses it for
    ''' detail lines and changes its ObjectFieldSetKey while doing so.
    ''' </summary>
    Private moCF As New GALTEVIO.Framework.Controls.CustomFields
    ''' <summary>
    ''' A nonzero value switches the page to the multiple-option layout: GetDetailList skips the
    ''' grid, and Update prices option 1 only when the line's Quote1 label is set.
    ''' </summary>
    Protected miMultipleQty As Int32
    ''' <summary>
    ''' Flips between list1 and list2 on each call to FormatCostMultiple, which stripes the detail
    ''' lines.
    ''' </summary>
    Protected msListClass As String
    Protected mlApprovedQty As Integer
    ''' <summary>
    ''' Option labels from the quote header; Update declares locals with the same names and reads
    ''' the labels from each detail row instead.
    ''' </summary>
    Protected msQuote1 As String
    Protected msQuote2 As String
    Protected msQuote3 As String
    Protected msQuote4 As String
    Protected msQuote5 As String
    Protected msQuote6 As String
    ''' <summary>
    ''' Taken from the mobile query-string value; when it is set, the form tabs are hidden.
    ''' </summary>
    Protected mbMobile As Boolean
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Order matters here. Keys and quote data are loaded before postback handling, and the lists
    ''' and hidden fields are built afterwards, so they reflect any save or status change made in
    ''' this request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True : ClientVendorAllowed = True
        InitPage("", "")

        moCF.Session = s

        mbMobile = u.OverrideBlank(Request.QueryString("mobile"), 0, "")

        'Is this a add mode or edit mode call?
        mlQuoteReplyKey = u.OverrideBlank(QS("QuoteReplyKey", False), 0, "")
        ' Both keys default to 0 when the query string lacks them.
        mlQuoteKey = u.OverrideBlank(QS("QuoteKey", False), 0, "")

        ' Get quote info
        GetQuoteInfo()

        'for cancel button
        msListingPage = "approval_list.aspx"

        'populates the form, but doesn't update
        GetData()

        'figure out what kind of postback if any
        If Not IsPostBack Then

            ' On a first load, the only action handled is removing the attachment named by
            ' AttachmentKey; the attachment lists load later in Page_Load, so they already leave
            ' it out.
            Select Case u.OverrideBlank(QS("PostAction", False), "")
                Case "Remove"
                    f.DeleteAttachment(u.OverrideBlank(QS("AttachmentKey", False), 0, ""), s.CompanyKey, s.UserKey)
            End Select

        Else
            'read the form values into the variables
            ReadForm()
            LoadCF()

            'handle the form submission if any
            Select Case msCommandButton
                ' Save stores the prices, and moves the reply to status 2 (Reply Not Finalized)
                ' only when no error has been recorded.
                Case "Save"
                    Update()

                    If u.ErrorCount = 0 Then
                        UpdateStatus(2)

                    End If
                Case "Cancel"
                    Cancel()
                ' Completing saves first, then sets status 3 (Reply Completed), emails the address
                ' from the reply row and closes the window; if the save records an error, the
                ' status stays as it was and the window stays open.
                Case "MarkCompleted"
                    Update()
                    If u.ErrorCount = 0 Then
                        UpdateStatus(3)
                        SendEmail()
                        Cancel()
                    End If
                ' Remove needs nothing on postback, because removal is handled on a first load
                ' through PostAction.
                Case "Remove"
                ' Any other command, including none, behaves like Save.
                Case Else
                    Update()
                    If u.ErrorCount = 0 Then
                        UpdateStatus(2)
                    End If
            End Select

        End If

        'redisplay data on form
        mbAddMode = False
        LoadCF()

        With ctlFormTabs
            ' Mobile requests hide the tab strip; otherwise the tabs get the theme, the client or
            ' staff section depending on the login type, and a crumb showing the quote number.
            If mbMobile Then
                .Visible = False
            Else
                .Theme = mlTheme
                If s.ClientVendorLogin Then .CCSection = GALTEVIO.Framework.Controls.CCSection.Client Else .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
                .AddCrumb("Edit Reply for Quote: " & mlQuoteNumber, "")
            End If
        End With

        With ctlFormButtons
            ' The complete button is offered while the reply is at status 1 or 2; after
            ' MarkCompleted in this request, UpdateStatus has already set 3, so the button does
            ' not appear.
            If mlQuoteReplyStatus <= 2 Then
                .AddButton("Complete Your Quote", "button", "button", "Submit('MarkCompleted');")
            End If
            .StatusMsg = msStatus
        End With

        GetDetailList()
        GetAttachments()
        GetReplyAttachments()
        GetSpecList()

        ' Rendered from moCF as LoadCF configured it; FormatFooterMultiple later points the same
        ' object at detail field sets.
        msCustomFields = moCF.RenderForDisplay(s, False)

        AddSecondButton()
        ' ReadForm reads these hidden fields back on the next postback, which carries the keys and
        ' mode across requests.
        AddField("AddMode", mbAddMode)
        AddField("QuoteReplyKey", mlQuoteReplyKey)
        AddField("QuoteKey", mlQuoteKey)
        AddField("QuoteReplyNumber", mlQuoteReplyNumber)
    End Sub

    ''' <summary>
    ''' Ends the page by emitting window.close() script; Cancel, ClearForm and the MarkCompleted
    ''' path all finish this way.
    ''' </summary>
    Private Sub CloseForm()
        AddScript("WindowClose", "window.close();")
    End Sub

    Private Sub ClearForm()

        CloseForm()

    End Sub

    ''' <summary>
    ''' Restores the keys from the hidden fields that Page_Load wrote; GetQuoteInfo and GetData have
    ''' already run with the query-string keys by the time this runs.
    ''' </summary>
    Private Sub ReadForm()

        'GetButton returns true if the button of that name and type was pressed
        '2nd value is value if true
        GetButton("Save", "CommandButton")

        mlQuoteReplyKey = u.OverrideBlank(Request.Form("QuoteReplyKey"), 0, "")
        mlQuoteKey = u.OverrideBlank(Request.Form("QuoteKey"), 0, "")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        mlQuoteReplyNumber = u.OverrideBlank(Request.Form("QuoteReplyNumber"), 0, "")

    End Sub

    ''' <summary>
    ''' Performs no checks of its own; it reports whether an error has already been recorded, so
    ''' Update writes nothing once an earlier step has failed.
    ''' </summary>
    Private Function ValidateForm() As Boolean

        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub Cancel()
        CloseForm()
    End Sub

    ''' <summary>
    ''' Loads the reply row by mlQuoteReplyKey and fills the display fields; it also replaces
    ''' mlQuoteKey with the reply's own quote key.
    ''' </summary>
    Private Sub GetData()

        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteReplyGetDetail")
        mRowQuote = row
        ' When no row comes back, the window is closed and the data layer's errors are shown.
        If d.Populated Then
            mlQuoteKey = u.OverrideNull(row("QuoteKey"), 0)
            mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
            mlQuoteReplyNumber = u.OverrideNull(row("QuoteReplyNumber"), 0)
            mlQuoteReplyStatus = u.OverrideNull(row("QuoteReplyStatus"), 0)
            ' Must come after the status assignment above, because GetStatusString reads
            ' mlQuoteReplyStatus.
            msStatusName = GetStatusString()
            msSubject = u.OverrideNull(row("Subject"), "")

            mdteQuoteDate = u.ToLocalDate(row("QuoteDate"), -1)
            mdteDueDate = u.ToLocalDate(row("DueDate"), -1)
            msDescription = u.OverrideNull(row("Description"), "")
            msSpecialComments = u.OverrideNull(row("SpecialComments"), "")

            msVendorName = u.OverrideNull(row("VendorName"), "")
            msEmail = u.OverrideNull(row("Email"), "")

        Else
            ClearForm()
            msErrors = d.ErrorsHTML()
        End If

    End Sub

    ''' <summary>
    ''' Walks each detail line returned by GetDetailDV, validates the posted costs for each option
    ''' that applies, and saves the line through sptQuoteReplyDetailUpdate. An invalid line is
    ''' skipped while the remaining lines are still saved. Page_Load checks u.ErrorCount afterwards
    ''' before changing the status.
    ''' </summary>
    Private Sub Update()

        Dim deQuote As DataView
        Dim drView As DataRowView
        Dim ldQuoteDetailKey As Long

        Dim mdQuoteUnitCost1 As Double
        Dim mdQuoteTotalCost1 As Double
        Dim mdQuoteUnitCost2 As Double
        Dim mdQuoteTotalCost2 As Double
        Dim mdQuoteUnitCost3 As Double
        Dim mdQuoteTotalCost3 As Double
        Dim mdQuoteUnitCost4 As Double
        Dim mdQuoteTotalCost4 As Double
        Dim mdQuoteUnitCost5 As Double
        Dim mdQuoteTotalCost5 As Double
        Dim mdQuoteUnitCost6 As Double
        Dim mdQuoteTotalCost6 As Double
        ' A 1-based line number used in the validation messages; it advances for every row,
        ' whether or not that row saves.
        Dim miDtlCount As Integer = 1
        Dim mbLineValid As Boolean
        Dim msQuote1 As String
        Dim msQuote2 As String
        Dim msQuote3 As String
        Dim msQuote4 As String
        Dim msQuote5 As String
        Dim msQuote6 As String

        If ValidateForm() Then

            deQuote = GetDetailDV()
            For Each drView In deQuote
                mbLineValid = True

                ldQuoteDetailKey = u.OverrideNull(drView("QuoteDetailKey"), 0)
                msQuote1 = u.OverrideNull(drView("Quote1"), "")
                msQuote2 = u.OverrideNull(drView("Quote2"), "")
                msQuote3 = u.OverrideNull(drView("Quote3"), "")
                msQuote4 = u.OverrideNull(drView("Quote4"), "")
                msQuote5 = u.OverrideNull(drView("Quote5"), "")
                msQuote6 = u.OverrideNull(drView("Quote6"), "")
                ' Option 1 is priced when the quote is single-quantity or when the line's Quote1
                ' label is set; options 2 to 6 are priced only when their label is set. This
                ' matches which inputs FormatCostMultiple renders.
                If miMultipleQty = 0 Or Len(msQuote1) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost1_" & ldQuoteDetailKey), 0, ""), "Invalid Unit Cost Line " & miDtlCount & " " & msQuote1) Then
                        mdQuoteUnitCost1 = u.OverrideBlank(Request.Form("UnitCost1_" & ldQuoteDetailKey), 0, "", 4)
                    Else
                        mbLineValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost1_" & ldQuoteDetailKey), 0, ""), "Invalid Total Cost Line " & miDtlCount & " " & msQuote1) Then
                        mdQuoteTotalCost1 = u.OverrideBlank(Request.Form("TotalCost1_" & ldQuoteDetailKey), 0, "", 2)
                    Else
                        mbLineValid = False
                    End If
                End If
                If Len(msQuote2) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost2_" & ldQuoteDetailKey), 0, ""), "Invalid Unit Cost Line " & miDtlCount & " " & msQuote2) Then
                        mdQuoteUnitCost2 = u.OverrideBlank(Request.Form("UnitCost2_" & ldQuoteDetailKey), 0, "", 4)
                    Else
                        mbLineValid = False
                    End If

                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost2_" & ldQuoteDetailKey), 0, ""), "Invalid Total Cost Line " & miDtlCount & " " & msQuote2) Then
                        mdQuoteTotalCost2 = u.OverrideBlank(Request.Form("TotalCost2_" & ldQuoteDetailKey), 0, "", 2)
                    Else
                        mbLineValid = False
                    End If
                End If
                If Len(msQuote3) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost3_" & ldQuoteDetailKey), 0, ""), "Invalid Unit CostLine " & miDtlCount & " " & msQuote3) Then
                        mdQuoteUnitCost3 = u.OverrideBlank(Request.Form("UnitCost3_" & ldQuoteDetailKey), 0, "", 4)
                    Else
                        mbLineValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost3_" & ldQuoteDetailKey), 0, ""), "Invalid Total Cost Line " & miDtlCount & " " & msQuote3) Then
                        mdQuoteTotalCost3 = u.OverrideBlank(Request.Form("TotalCost3_" & ldQuoteDetailKey), 0, "", 2)
                    Else
                        mbLineValid = False
                    End If
                End If

                If Len(msQuote4) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost4_" & ldQuoteDetailKey), 0, ""), "Invalid Unit CostLine " & miDtlCount & " " & msQuote4) Then
                        mdQuoteUnitCost4 = u.OverrideBlank(Request.Form("UnitCost4_" & ldQuoteDetailKey), 0, "", 4)
                    Else
                        mbLineValid = False
                    End If

                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost4_" & ldQuoteDetailKey), 0, ""), "Invalid Total Cost  Line " & miDtlCount & " " & msQuote4) Then
                        mdQuoteTotalCost4 = u.OverrideBlank(Request.Form("TotalCost4_" & ldQuoteDetailKey), 0, "", 2)
                    Else
                        mbLineValid = False
                    End If
                End If
                If Len(msQuote5) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost5_" & ldQuoteDetailKey), 0, ""), "Invalid Unit CostLine " & miDtlCount & " " & msQuote5) Then
                        mdQuoteUnitCost5 = u.OverrideBlank(Request.Form("UnitCost5_" & ldQuoteDetailKey), 0, "", 4)
                    Else
                        mbLineValid = False
                    End If

                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost5_" & ldQuoteDetailKey), 0, ""), "Invalid Total Cost Line " & miDtlCount & " " & msQuote5) Then
                        mdQuoteTotalCost5 = u.OverrideBlank(Request.Form("TotalCost5_" & ldQuoteDetailKey), 0, "", 2)
                    Else
                        mbLineValid = False
                    End If
                End If

                If Len(msQuote6) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost6_" & ldQuoteDetailKey), 0, ""), "Invalid Unit Cost  Line " & miDtlCount & " " & msQuote6) Then
                        mdQuoteUnitCost6 = u.OverrideBlank(Request.Form("UnitCost6_" & ldQuoteDetailKey), 0, "", 4)
                    Else
                        mbLineValid = False
                    End If

                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost6_" & ldQuoteDetailKey), 0, ""), "Invalid Total Cost Line " & miDtlCount & " " & msQuote6) Then
                        mdQuoteTotalCost6 = u.OverrideBlank(Request.Form("TotalCost6_" & ldQuoteDetailKey), 0, "", 2)
                    Else
                        mbLineValid = False
                    End If
                End If
                ' Advanced before the save, so the next row's messages use the next number.
                miDtlCount += 1
                ' When the line is valid, all six option cost pairs are sent together with the
                ' line's comment.
                If mbLineValid Then

                    d.RemoveParameters(False)
                    d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, u.DBValue(mlQuoteReplyKey), 0, 0)
                    d.AddParameter("@QuoteDetailKey", SqlDbType.Int, 16, u.DBValue(ldQuoteDetailKey), 0, 0)
                    d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mdQuoteUnitCost1), 0, 0)
                    d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mdQuoteTotalCost1), 0, 0)
                    'multiple
                    d.AddParameter("@UnitCost2", SqlDbType.Money, 16, u.DBValue(mdQuoteUnitCost2), 0, 0)
                    d.AddParameter("@TotalCost2", SqlDbType.Money, 16, u.DBValue(mdQuoteTotalCost2), 0, 0)
                    d.AddParameter("@UnitCost3", SqlDbType.Money, 16, u.DBValue(mdQuoteUnitCost3), 0, 0)
                    d.AddParameter("@TotalCost3", SqlDbType.Money, 16, u.DBValue(mdQuoteTotalCost3), 0, 0)
                    d.AddParameter("@UnitCost4", SqlDbType.Money, 16, u.DBValue(mdQuoteUnitCost4), 0, 0)
                    d.AddParameter("@TotalCost4", SqlDbType.Money, 16, u.DBValue(mdQuoteTotalCost4), 0, 0)
                    d.AddParameter("@UnitCost5", SqlDbType.Money, 16, u.DBValue(mdQuoteUnitCost5), 0, 0)
                    d.AddParameter("@TotalCost5", SqlDbType.Money, 16, u.DBValue(mdQuoteTotalCost5), 0, 0)
                    d.AddParameter("@UnitCost6", SqlDbType.Money, 16, u.DBValue(mdQuoteUnitCost6), 0, 0)
                    d.AddParameter("@TotalCost6", SqlDbType.Money, 16, u.DBValue(mdQuoteTotalCost6), 0, 0)

                    ' Comments arrive under the detail-key prefix, for example 57_Comments, which
                    ' matches the textarea names in both footers.
                    d.AddParameter("@Comments", SqlDbType.VarChar, 1000, u.DBValue(u.OverrideNull(Request.Form(ldQuoteDetailKey & "_Comments"), "")), 0, 0)

                    d.ExecNonQuery("sptQuoteReplyDetailUpdate")

                    ' Only a return value of -1 produces a message; other negative returns add no
                    ' error and so do not block the status change.
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            u.ErrorAdd("This value could not be updated")
                        End If
                    End If
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Loads the quote header by mlQuoteKey: its number, status, custom field key, purchase order
    ''' type, MultipleQty setting, the six option labels and the project details.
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
            msProjectName = u.OverrideNull(row("ProjectName"), "")
            msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")

            ' Example: number "P-12" and name "Roof" give "P-12 - Roof"; a name alone gives
            ' "Roof"; with neither, the field stays empty.
            If msProjectName <> "" And msProjectNumber <> "" Then
                msFullProjectName = msProjectNumber & " - " & msProjectName
            ElseIf msProjectName <> "" Then
                msFullProjectName = msProjectName
            ElseIf msProjectNumber <> "" Then
                msFullProjectName = msProjectNumber
            End If
            ' mbHasDetail stays False when DetailCount is null or 0.
            If u.OverrideNull(row("DetailCount"), 0) > 0 Then mbHasDetail = True
        End If



    End Sub

    ''' <summary>
    ''' RenderMultipleQuotes renders multiple-quantity quotes instead, so in that case the grid is
    ''' left unbound.
    ''' </summary>
    Private Sub GetDetailList()
        If miMultipleQty > 0 Then Exit Sub
        DtlList.Theme = mlTheme
        DtlList.s = s
        DtlList.DataSource = GetDetailDV()
        DtlList.DataBind() 'use databind if always calling gettheList non-ajax.0
    End Sub
    ''' <summary>
    ''' Looks up spec sheets linked to the quote under the entity "Est"; the grid is bound and
    ''' mbHasSpecs is set only when rows come back, and the control is disposed in either case.
    ''' </summary>
    Private Sub GetSpecList()

        d.RemoveParameters(False)
        d.AddParameter("@EntityKey", mlQuoteKey, 0, 0)
        d.AddParameter("@Entity", "Est", 0, 0)

        SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")
        If d.Populated Then
            mbHasSpecs = True
            SpecList.DataBind()
        End If
        SpecList.Dispose()


    End Sub
    ''' <summary>
    ''' Returns one row per quote detail line, with the reply's current costs and comments; Update
    ''' and both rendering paths call it, and each call runs the stored procedure again.
    ''' </summary>
    Private Function GetDetailDV() As DataView

        d.RemoveParameters(False)
        d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
        d.AddParameter("@QuoteReplyKey", mlQuoteReplyKey, 0, 0)
        GetDetailDV = d.ExecuteDataView("sptQuoteVendorReplyGet")

    End Function

    ''' <summary>
    ''' Resets msListClass to list2, so after FormatCostMultiple toggles it, the first line is
    ''' striped list1, the second list2, and so on; it returns Nothing when the quote has no detail
    ''' lines.
    ''' </summary>
    Protected Function RenderMultipleQuotes() As String
        Dim de As DataView
        Dim drView As DataRowView
        msListClass = "list2"
        de = GetDetailDV()
        If de.Count > 0 Then
            For Each drView In de
                RenderMultipleQuotes &= FormatCostMultiple(drView)

            Next
        End If


    End Function
    ''' <summary>
    ''' The field is set before the database call, so the button test in Page_Load uses the new
    ''' status within this request.
    ''' </summary>
    Private Sub UpdateStatus(ByVal NewStatus As Long)

        mlQuoteReplyStatus = NewStatus

        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
        d.AddParameter("@NewStatus", SqlDbType.Int, 16, NewStatus, 0, 0)
        d.ExecNonQuery("sptQuoteReplyChangeStatus")
    End Sub

    ''' <summary>
    ''' Any status other than 1, 2 or 3 leaves the result as Nothing.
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
    ''' Builds the message body by fetching email_reply.aspx with Action=3 and the quote and reply
    ''' keys, and addresses it to msEmail; if the body cannot be built, it records an error instead.
    ''' It runs after the status is already 3, so a failed email does not undo that.
    ''' </summary>
    Private Sub SendEmail()
        Dim mo As New GALTEVIO.Framework.SMTP(s, Nothing)

        With mo
            If .GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_reply.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&QuoteKey=" & mlQuoteKey & "&QuoteReplyKey=" & mlQuoteReplyKey, False), False, True) Then
                .Subject = "Response to your request for quote"
                ' Example: with the project "P-12 - Roof", the subject becomes "Response to your
                ' request for quote: P-12 - Roof".
                If msFullProjectName <> "" Then .Subject = "Response to your request for quote: " & msFullProjectName

                .AddTo(msEmail, "")
                ' The sender is the logged-in user's address, or the system address when the user
                ' has none.
                If s.UserEmail.Length > 0 Then
                    .From = s.UserEmail
                Else
                    .From = s.SystemEmail("system@mailhost.example")
                End If
                'send the email
                .SendMail("", "", 0)
            Else
                'error!!!
                u.ErrorAdd("There was an error sending the email notification")
            End If
        End With

    End Sub

    ''' <summary>
    ''' Binds the quote's own attachments (entity "Quotes", keyed by mlQuoteKey); the grid is bound
    ''' even when empty, and mbHasAttachments records whether anything was found.
    ''' </summary>
    Private Sub GetAttachments()

        d.RemoveParameters(False)
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "Quotes", 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlQuoteKey, 0, 0)
        AttList.Theme = mlTheme
        AttList.s = s
        AttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
        AttList.DataBind()
        If d.Populated Then
            mbHasAttachments = True
        End If

    End Sub

    ''' <summary>
    ''' Same lookup as GetAttachments, but for the reply (entity "QuoteReply", keyed by
    ''' mlQuoteReplyKey); both keys are handed to the grid as page variables.
    ''' </summary>
    Private Sub GetReplyAttachments()

        d.RemoveParameters(False)
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "QuoteReply", 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)

        ReplyAttList.PageVariables.Add("QuoteReplyKey", mlQuoteReplyKey)
        ReplyAttList.PageVariables.Add("QuoteKey", mlQuoteKey)
        ReplyAttList.Theme = mlTheme
        ReplyAttList.s = s
        ReplyAttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
        ReplyAttList.DataBind()

    End Sub

    ''' <summary>
    ''' A quote-specific field set (CustomFieldKey) takes priority; otherwise the header field set
    ''' of the purchase order type is used.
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
    ''' Returns the purchase order type's HeaderFieldSetKey, or 0 when the quote has no type, the
    ''' type row is missing, or the column is null.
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
    ''' Builds the footer for a single-quantity detail row. It renders the line's custom fields with
    ''' a private CustomFields instance, so the page-level moCF keeps the header set. It then adds
    ''' the long description and an HTML-encoded comments textarea named {QuoteDetailKey}_Comments,
    ''' which Update reads back.
    ''' </summary>
    Protected Function FormatFooter(ByVal row As DataRowView) As String

        Dim lCFKey As Long
        Dim msComments As String
        Dim moCF As New GALTEVIO.Framework.Controls.CustomFields

        lCFKey = u.OverrideNull(row("CustomFieldKey"), 0)
        If lCFKey > 0 Then
            With moCF
                .Session = s
                .ObjectFieldSetKey = lCFKey
                .LabelClass = "textNormalWhite"
                .LabelWidth = 150
                .EditClass = "textNormalWhite"
                .InputWidth = 300
                .AddTableTags = True
                .GetData()
                FormatFooter = .RenderForDisplay(s, False)
            End With
        End If

        'add the long description
        msComments = u.OverrideNull(row("LongDescription"), "")
        ' Only CRLF pairs become <br>, so text without CRLF shows as one run.
        If msComments.Length > 0 Then FormatFooter &= Replace(row("LongDescription"), vbCrLf, "<br>") & "<br>"

        ' add comments
        FormatFooter &= "<br>Comments:<br>" & "<textarea rows=3 cols=60 name='" & row("QuoteDetailKey") & "_Comments' class='textbox'>" & Server.HtmlEncode(u.OverrideNull(row("Comments"), "")) & "</textarea>"

    End Function
    ''' <summary>
    ''' Multiple-option version of FormatFooter that also adds the short description. It reuses the
    ''' page-level moCF, so after it runs, moCF points at the last line's field set rather than the
    ''' header's.
    ''' </summary>
    Protected Function FormatFooterMultiple(ByVal row As DataRowView) As String
        Dim lCFKey As Long
        Dim msShortDesc As String
        Dim msComments As String

        lCFKey = u.OverrideNull(row("CustomFieldKey"), 0)
        If lCFKey > 0 Then
            With moCF
                .ObjectFieldSetKey = lCFKey
                .GetData()
                FormatFooterMultiple = "<table border='0' cellspacing='0' cellpadding='0'>" & .RenderForDisplay(s, False) & "</table>"

            End With
        End If

        'add the short description
        msShortDesc = u.OverrideNull(row("ShortDescription"), "")
        If msShortDesc.Length > 0 Then FormatFooterMultiple &= Replace(row("ShortDescription"), vbCrLf, "<br>") & "<br>"

        'add the long description
        msComments = u.OverrideNull(row("LongDescription"), "")
        If msComments.Length > 0 Then FormatFooterMultiple &= Replace(row("LongDescription"), vbCrLf, "<br>") & "<br>"

        ' add comments
        FormatFooterMultiple &= "<br>Comments:<br>" & "<textarea rows=3 cols=60 name='" & row("QuoteDetailKey") & "_Comments' class='textbox'>" & Server.HtmlEncode(u.OverrideNull(row("Comments"), "")) & "</textarea>"
    End Function
    ''' <summary>
    ''' Renders the option-1 unit cost input, rounded to two decimals for display; the name
    ''' UnitCost1_{key} matches option 1 in FormatCostMultiple, so Update reads both layouts the
    ''' same way. Example: key 57 gives UnitCost1_57 and calls CalcTotal(1, 57) on change.
    ''' </summary>
    Protected Function FormatUnitCost(ByVal row As DataRowView) As String
        Dim lQuoteDetailKey As Long

        lQuoteDetailKey = u.OverrideNull(row("QuoteDetailKey"), 0)

        FormatUnitCost = "<input type='text' name='UnitCost1_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost"), 0, 2), 2) & "' onchange='CalcTotal(1, " & lQuoteDetailKey & ");'>"
    End Function
    ''' <summary>
    ''' Renders the total cost input the same way as FormatUnitCost, but editing it calls
    ''' CalcUnitCost(1, key) rather than CalcTotal.
    ''' </summary>
    Protected Function FormatTotalCost(ByVal row As DataRowView) As String
        Dim lQuoteDetailKey As Long

        lQuoteDetailKey = u.OverrideNull(row("QuoteDetailKey"), 0)

        FormatTotalCost = "<input type='text' name='TotalCost1_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost"), 0, 2), 2) & "' onchange='CalcUnitCost(1, " & lQuoteDetailKey & ");'>"

    End Function

    ''' <summary>
    ''' Builds one detail line as a small table. It starts with a header row, then adds one row for
    ''' each of options 1 to 6 whose label is set on the line. Each option row shows the quantity, a
    ''' hidden QuantityN_{key} field, the units, and UnitCostN_ and TotalCostN_ inputs that call
    ''' CalcTotal(N, key) and CalcUnitCost(N, key). A final row holds the FormatFooterMultiple
    ''' output.
    ''' </summary>
    Protected Function FormatCostMultiple(ByVal row As DataRowView) As String
        Dim msb As New StringBuilder
        Dim lQuoteDetailKey As Long = u.OverrideNull(row("QuoteDetailKey"), 0)
        Dim msQtyView As String

        ' Toggles once per line, so all rows of one line share a class.
        If msListClass = "list2" Then msListClass = "list1" Else msListClass = "list2"
        msb.Append("<table cellpadding='0' cellspacing='0' border='0'>")
        msb.Append("<tr>")
        msb.Append("<td class='listheader'>&nbsp;</td><td class='listheader'>Option</td><td class='listheader'>Qty</td><td class='listheader'>Units</td><td class='listheader'>Unit Cost</td><td class='listheader'>Total Cost</td>")


        msb.Append("</tr>")
        ' Option 1 reads the unsuffixed Quantity, UnitDescription, UnitCost and TotalCost columns;
        ' options 2 to 6 read the same columns with their number appended.
        If Len(u.OverrideNull(row("Quote1"), "")) > 0 Then
            msQtyView = u.OverrideNull(row("Quantity"), 0, 2).ToString()
            msb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote1"), "")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & msQtyView & "")
            ' The hidden quantity field posts back with the form, but Update reads only the cost
            ' inputs and comments.
            msb.Append("<input type='hidden' name='Quantity1_" & lQuoteDetailKey & "' value='" & msQtyView & "'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='UnitCost1_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost"), 0, 2), 2) & "' onchange='CalcTotal(1," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='TotalCost1_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost"), 0, 2), 2) & "' onchange='CalcUnitCost(1," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("</tr>")
        End If
        ' Each later block differs only in the option number used in column names, input names and
        ' script arguments; for example, option 2 on key 57 posts UnitCost2_57 and TotalCost2_57.
        If Len(u.OverrideNull(row("Quote2"), "")) > 0 Then
            msQtyView = u.OverrideNull(row("Quantity2"), 0, 2).ToString()
            msb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote2"), "")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & msQtyView)
            msb.Append("<input type='hidden' name='Quantity2_" & lQuoteDetailKey & "' value='" & msQtyView & "'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription2")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='UnitCost2_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost2"), 0, 2), 2) & "' onchange='CalcTotal(2," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='TotalCost2_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost2"), 0, 2), 2) & "' onchange='CalcUnitCost(2," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote3"), "")) > 0 Then
            msQtyView = u.OverrideNull(row("Quantity3"), 0, 2).ToString()
            msb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote3"), "")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & msQtyView)
            msb.Append("<input type='hidden' name='Quantity3_" & lQuoteDetailKey & "' value='" & msQtyView & "'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription3")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='UnitCost3_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost3"), 0, 2), 2) & "' onchange='CalcTotal(3," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='TotalCost3_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost3"), 0, 2), 2) & "' onchange='CalcUnitCost(3," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote4"), "")) > 0 Then
            msQtyView = u.OverrideNull(row("Quantity4"), 0, 2).ToString()
            msb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote4"), "")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & msQtyView)
            msb.Append("<input type='hidden' name='Quantity4_" & lQuoteDetailKey & "' value='" & msQtyView & "'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription4")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='UnitCost4_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost4"), 0, 2), 2) & "' onchange='CalcTotal(4," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='TotalCost4_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost4"), 0, 2), 2) & "' onchange='CalcUnitCost(4," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote5"), "")) > 0 Then
            msQtyView = u.OverrideNull(row("Quantity5"), 0, 2).ToString()
            msb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote5"), "")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & msQtyView)
            msb.Append("<input type='hidden' name='Quantity5_" & lQuoteDetailKey & "' value='" & msQtyView & "'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription5")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='UnitCost5_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost5"), 0, 2), 2) & "' onchange='CalcTotal(5," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='TotalCost5_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost5"), 0, 2), 2) & "' onchange='CalcUnitCost(5," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote6"), "")) > 0 Then
            msQtyView = u.OverrideNull(row("Quantity6"), 0, 2).ToString()
            msb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote6"), "")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & msQtyView)
            msb.Append("<input type='hidden' name='Quantity6_" & lQuoteDetailKey & "' value='" & msQtyView & "'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription6")) & "</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='UnitCost6_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("UnitCost6"), 0, 2), 2) & "' onchange='CalcTotal(6," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("<td class='" & msListClass & "' width='100'>")
            msb.Append("<input type='text' name='TotalCost6_" & lQuoteDetailKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost6"), 0, 2), 2) & "' onchange='CalcUnitCost(6," & lQuoteDetailKey & ");'>")
            msb.Append("</td>")
            msb.Append("</tr>")
        End If

        ' The footer row spans the five columns after the spacer cell.
        msb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td><td class='" & msListClass & "' colspan=5>")
        msb.Append(FormatFooterMultiple(row))
        msb.Append("</td>")
        msb.Append("</tr>")
        msb.Append("</table>")
        Return msb.ToString

    End Function

End Class
End Namespace
