' Resolves, authorizes and packages file attachments for API records, and produces resized image
' thumbnails with an on-disk cache. Access checks start from a normalized entity name or from an
' attachment row's AssociatedEntity. Detail rows are walked up to their parent record with
' company-scoped SQL, a concrete authorization entity is chosen (plain or credit-card voucher,
' purchase order kind), and the check ends in an entity-detail load that must report Allowed.
' Attachment rows from a DataTable or ASObject become client objects with encrypted keys and
' absolute content and thumbnail URLs, and ApplyAttachmentsToRecord spreads them over a record's
' header, detail lines and comment groups by scope. Thumbnails come either from a storage
' provider's own thumbnail URL or from downloading the content and resizing it, and they are
' cached per company under a name hashed from the attachment's metadata.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace WJAPP.Framework.Utility
Public Class AttachmentMediaService
  ''' <summary>
  ''' Edge of the square bounding box in pixels. It is used for local resizing, for provider
  ''' thumbnail requests and in the cache hash, so changing it produces new cache names rather than
  ''' reusing old thumbnails.
  ''' </summary>
  Public Const ThumbnailSize As Integer = 320

  ''' <summary>
  ''' Cap on downloaded bytes (25 x 1024 x 1024 = 26,214,400). It is checked against the declared
  ''' Content-Length and again against the bytes actually read.
  ''' </summary>
  Private Const MaximumSourceBytes As Long = 25 * 1024 * 1024
  ''' <summary>
  ''' Width times height limit, checked before drawing. For example, an 8000 x 6000 image
  ''' (48,000,000 pixels) is refused, while 6000 x 6000 (36,000,000) passes.
  ''' </summary>
  Private Const MaximumImagePixels As Long = 40000000
  ''' <summary>
  ''' A cached thumbnail is served while younger than this many days. RemoveExpiredCacheFiles
  ''' deletes files older than three times this value, which is six days.
  ''' </summary>
  Private Const CacheDays As Integer = 2
  ''' <summary>
  ''' Part of the cache hash material, so changing it moves every thumbnail to a new cache name and
  ''' leaves the old files to expire.
  ''' </summary>
  Private Const ProcessorVersion As String = "1"

  ''' <summary>
  ''' Every query, rights check and cache path is scoped to this key, and GetAttachment drops rows
  ''' whose CompanyKey differs from it.
  ''' </summary>
  Private ReadOnly companyKey As Long
  Private ReadOnly userKey As Long
  Private ReadOnly d As New GALTEVIO.Framework.DAL
  Private ReadOnly u As New GALTEVIO.Framework.Utilities
  Private ReadOnly f As New GALTEVIO.Framework.Functions
  ''' <summary>
  ''' Created lazily by EntityRights and then reused for the lifetime of this instance.
  ''' </summary>
  Private rights As GALTEVIO.Framework.Rights

  ''' <summary>
  ''' An instance is bound to one company and one user; all authorization and storage lookups use
  ''' these two keys.
  ''' </summary>
  Public Sub New (companyKey As Long, userKey As Long)
    Me.companyKey = companyKey
    Me.userKey = userKey
  End Sub

  ''' <summary>
  ''' Maps the many client spellings of an entity to one canonical name. Spaces are removed and the
  ''' text is lowercased first, so "Expense Report" becomes "expensereport" and returns
  ''' "tExpenseEnvelope". Blank input returns an empty string, and any unknown name returns
  ''' "INVALID", which CanAccessAttachments denies.
  ''' </summary>
  Public Shared Function NormalizeEntity (entity As String) As String
    If String.IsNullOrWhiteSpace (entity) Then Return String.Empty

    Dim e As String = entity.Replace (" ", String.Empty).ToLowerInvariant ()

    Select Case e
      Case "timesheet", "ttimesheet" : Return "tTimeSheet"
      Case "expense", "expensereport", "expenseenvelope", "texpenseenvelope" : Return "tExpenseEnvelope"
      Case "estimate", "testimate" : Return "tEstimate"
      Case "vendorinvoice", "voucher", "tvoucher", "creditcardcharge", "creditcard", "credit_card", "tvouchercc" : Return "tVoucher"
      Case "clientinvoice", "invoice", "tinvoice" : Return "tInvoice"
      ' PO, IO and BO variants all collapse to one entity here; the concrete kind is recovered
      ' later from the POKind column when authorizing.
      Case "po", "io", "bo", "purchaseorder", "insertionorder", "broadcastorder", "tpurchaseorder", "tpurchaseorderpo", "tpurchaseorderio", "tpurchaseorderbc" : Return "tPurchaseOrder"
      Case "journalentry", "tjournalentry" : Return "tJournalEntry"
      Case "deliverable", "deliverablereview", "deliverable_approve", "treviewdeliverable" : Return "tReviewDeliverable"
      ' Some canonical names carry no t prefix; CanAccessAttachments later translates
      ' ProjectRequest and Calendar into tRequest and submittedMeeting.
      Case "projectrequest", "projectrequests", "trequest" : Return "ProjectRequest"
      Case "meeting", "meetingapproval", "meeting_approve", "submittedmeeting", "calendar" : Return "Calendar"
      Case "revenueforecast", "forecast", "tforecast" : Return "tForecast"
      Case "billingworksheet", "tbilling", "tbillingapprove" : Return "tBilling"
      Case "task", "taskassignment", "task_assignment", "ttaskassignment" : Return "Task"
      Case "quote", "quotereply", "tquotereply" : Return "QuoteReply"
      Case "tracking", "trackingform", "forms", "tform" : Return "Forms"
      Case Else : Return "INVALID"
    End Select
  End Function

  ''' <summary>
  ''' Lists one record's attachments for this company and asks the procedure to leave out inline
  ''' images. No access check is made here, so callers pair this with CanAccessAttachments.
  ''' </summary>
  Public Function GetAttachments (entity As String, entityKey As Long) As DataTable
    d.RemoveParameters (False)
    d.AddParameter ("@CompanyKey", companyKey, 0, 0)
    d.AddParameter ("@AssociatedEntity", entity, 0, 0)
    d.AddParameter ("@EntityKey", entityKey, 0, 0)
    d.AddParameter ("@ExcludeInlineImages", 1L, 0, 0)
    Return d.ExecuteDataTable ("spApiAttachmentGetEntityList")
  End Function

  ''' <summary>
  ''' Decides whether the user may see a record's attachments. Most entities are authorized by
  ''' loading the record through the entity-detail service. Vouchers and purchase orders are first
  ''' refined to their concrete subtype, and tasks, quote replies and forms are checked with the
  ''' rights object instead. A key of zero or less, or an unknown entity, yields False.
  ''' </summary>
  Public Function CanAccessAttachments (entity As String, entityKey As Long) As Boolean
    Dim authEntity As String = String.Empty
    Dim normalized As String = NormalizeEntity (entity)
    Select Case normalized
      Case "tTimeSheet", "tExpenseEnvelope", "tEstimate", "tInvoice", "tJournalEntry", "tReviewDeliverable", "tForecast", "tBilling"
        authEntity = normalized
      Case "tVoucher"
        ' Gives an empty string when the voucher is missing or belongs to another company, which
        ' makes CanLoadAuthorizationEntity deny.
        authEntity = VoucherAuthorizationEntity (entityKey)
      Case "tPurchaseOrder"
        authEntity = PurchaseOrderAuthorizationEntity (entityKey)
      Case "ProjectRequest"
        authEntity = "tRequest"
      Case "Calendar"
        authEntity = "submittedMeeting"
      Case "Task"
        ' Bypass transaction rights and check only on Task rights.
        Return entityKey > 0 AndAlso EntityRights ().checkAccess (companyKey, "tTask", entityKey, "", True, False, False, "")
      Case "QuoteReply"
        ' A quote reply is authorized through its parent quote. Because the join filters on
        ' CompanyKey, a reply from another company returns 0 and is denied.
        Dim quoteKey = GetFinancialParentKey ("SELECT q.QuoteKey FROM tQuoteReply qr (nolock) INNER JOIN tQuote q (nolock) ON qr.QuoteKey = q.QuoteKey WHERE qr.QuoteReplyKey = @EntityKey AND q.CompanyKey = @CompanyKey", entityKey)
        Return quoteKey > 0 AndAlso EntityRights ().checkAccess (companyKey, "tQuote", quoteKey, "", True, False, False, "")
      Case "Forms"
        Return entityKey > 0 AndAlso EntityRights ().checkAccess (companyKey, "tForm", entityKey, "", True, False, False, "")
      Case Else
        Return False
    End Select

    Return CanLoadAuthorizationEntity (authEntity, entityKey)
  End Function

  ''' <summary>
  ''' Builds the rights object only on first use, so the tTask, tQuote and tForm checks share one
  ''' instance.
  ''' </summary>
  Private Function EntityRights () As GALTEVIO.Framework.Rights
    If rights Is Nothing Then
      rights = New GALTEVIO.Framework.Rights (userKey, companyKey, True)
    End If

    Return rights
  End Function

  ''' <summary>
  ''' Returns the attachment only if it exists, belongs to this company and its owning record passes
  ''' the access check; in every other case the result is Nothing rather than an error.
  ''' </summary>
  Public Function GetAttachment (attachmentKey As Long) As DataRow
    d.RemoveParameters (False)
    d.AddParameter ("@AttachmentKey", attachmentKey, 0, 0)
    Dim row = d.ExecuteDataRow ("sptAttachmentGet")

    ' The company comparison runs before the rights lookups, so rows from other companies trigger
    ' no parent-record queries.
    If row Is Nothing OrElse Convert.ToInt64 (u.OverrideNull (row ("CompanyKey"), 0L)) <> companyKey Then Return Nothing
    If Not CanAccessAttachment (row) Then Return Nothing
    Return row
  End Function

  ''' <summary>
  ''' Works out which record governs an attachment row. Detail owners (expense receipt, voucher
  ''' detail, purchase order detail, review comment, task assignment) are mapped to their parent key
  ''' with a company-scoped join. Header owners keep the row's own EntityKey, and any other entity
  ''' is handed back to CanAccessAttachments by name.
  ''' </summary>
  Private Function CanAccessAttachment (row As DataRow) As Boolean
    Dim entity As String = Convert.ToString (u.OverrideNull (row ("AssociatedEntity"), String.Empty))
    Dim attachedEntityKey As Long = Convert.ToInt64 (u.OverrideNull (row ("EntityKey"), 0L))
    Dim authEntity As String = String.Empty
    Dim authEntityKey As Long = attachedEntityKey

    Select Case entity.ToLowerInvariant ()
      Case "expensereceipt"
        authEntity = "tExpenseEnvelope"
        authEntityKey = GetFinancialParentKey (
          "SELECT er.ExpenseEnvelopeKey FROM tExpenseReceipt er (nolock) INNER JOIN tExpenseEnvelope ee (nolock) ON er.ExpenseEnvelopeKey = ee.ExpenseEnvelopeKey WHERE er.ExpenseReceiptKey = @EntityKey AND ee.CompanyKey = @CompanyKey",
          attachedEntityKey)
      Case "tvoucherdetail"
        ' The voucher key must be known before VoucherAuthorizationEntity can choose between
        ' tVoucher and tVoucherCC, which is why these two statements run in this order.
        authEntityKey = GetFinancialParentKey (
          "SELECT vd.VoucherKey FROM tVoucherDetail vd (nolock) INNER JOIN tVoucher v (nolock) ON vd.VoucherKey = v.VoucherKey WHERE vd.VoucherDetailKey = @EntityKey AND v.CompanyKey = @CompanyKey",
          attachedEntityKey)
        authEntity = VoucherAuthorizationEntity (authEntityKey)
      Case "tpurchaseorderdetail"
        authEntityKey = GetFinancialParentKey (
          "SELECT pod.PurchaseOrderKey FROM tPurchaseOrderDetail pod (nolock) INNER JOIN tPurchaseOrder po (nolock) ON pod.PurchaseOrderKey = po.PurchaseOrderKey WHERE pod.PurchaseOrderDetailKey = @EntityKey AND po.CompanyKey = @CompanyKey",
          attachedEntityKey)
        authEntity = PurchaseOrderAuthorizationEntity (authEntityKey)
      Case "treviewcomment"
        authEntity = "tReviewDeliverable"
        authEntityKey = GetFinancialParentKey (
          "SELECT rr.ReviewDeliverableKey FROM tReviewComment rc (nolock) INNER JOIN tReviewRound rr (nolock) ON rc.ReviewRoundKey = rr.ReviewRoundKey INNER JOIN tReviewDeliverable rd (nolock) ON rr.ReviewDeliverableKey = rd.ReviewDeliverableKey WHERE rc.ReviewCommentKey = @EntityKey AND rd.CompanyKey = @CompanyKey",
          attachedEntityKey)
      Case "taskassignment"
        authEntityKey = GetFinancialParentKey (
          "SELECT ta.TaskKey FROM tTaskAssignment ta (nolock) INNER JOIN tTask t (nolock) ON ta.TaskKey = t.TaskKey WHERE ta.TaskAssignmentKey = @EntityKey AND t.CompanyKey = @CompanyKey",
          attachedEntityKey)
        ' When no parent task is found, the attachment's own key is used as the task key.
        If authEntityKey = 0 Then authEntityKey = attachedEntityKey

        Return CanAccessAttachments ("Task", authEntityKey)
      ' Keep these cases separate — authEntityKey is intentionally not overridden.
      Case "expense", "expensereport", "expenseenvelope", "texpenseenvelope"
        authEntity = "tExpenseEnvelope"
      Case "estimate", "testimate"
        authEntity = "tEstimate"
      Case "vendorinvoice", "voucher", "tvoucher", "creditcardcharge", "creditcard", "credit_card", "tvouchercc"
        authEntity = VoucherAuthorizationEntity (attachedEntityKey)
      Case "clientinvoice", "invoice", "tinvoice"
        authEntity = "tInvoice"
      Case "journalentry", "tjournalentry"
        authEntity = "tJournalEntry"
      Case "deliverable", "deliverablereview", "deliverable_approve", "treviewdeliverable"
        authEntity = "tReviewDeliverable"
      Case "po", "io", "bo", "purchaseorder", "insertionorder", "broadcastorder", "tpurchaseorder", "tpurchaseorderpo", "tpurchaseorderio", "tpurchaseorderbc"
        authEntity = PurchaseOrderAuthorizationEntity (attachedEntityKey)
      Case Else
        ' Timesheets, forecasts, billing, requests, meetings, quote replies and forms arrive here
        ' and go through NormalizeEntity; any name it does not know becomes INVALID and is denied.
        Return CanAccessAttachments (entity, attachedEntityKey)
    End Select

    Return CanLoadAuthorizationEntity (authEntity, authEntityKey)
  End Function

  ''' <summary>
  ''' Final gate for most checks. An empty entity name or a non-positive key denies access without a
  ''' call. Otherwise the record is loaded for the approval-detail surface, and access is granted
  ''' only when the result status is Allowed.
  ''' </summary>
  Private Function CanLoadAuthorizationEntity (entity As String, entityKey As Long) As Boolean
    If entityKey <= 0 OrElse entity.Length = 0 Then Return False

    Dim result = (New API.APIEntityDetailService (companyKey, userKey)).Load (entity, entityKey, API.APIFieldSecuritySurface.ApprovalDetail)
    Return result IsNot Nothing AndAlso result.Status = API.APIEntityDetailStatus.Allowed
  End Function

  Private Function GetFinancialParentKey (sql As String, entityKey As Long) As Long
    Dim d As New GALTEVIO.Framework.DAL
    d.RemoveParameters (False)
    d.AddParameter ("@CompanyKey", companyKey, 0, 0)
    d.AddParameter ("@EntityKey", entityKey, 0, 0)
    Dim row = d.ExecuteDataRow (CommandType.Text, sql)

    If row Is Nothing OrElse row.ItemArray.Length = 0 Then Return 0
    Return Convert.ToInt64 (u.OverrideNull (row (0), 0L))
  End Function

  ''' <summary>
  ''' Chooses tVoucherCC or tVoucher from the voucher's CreditCard flag, reading a null flag as 0. A
  ''' non-positive key, or a voucher outside this company, gives an empty string.
  ''' </summary>
  Private Function VoucherAuthorizationEntity (voucherKey As Long) As String
    If voucherKey <= 0 Then Return String.Empty

    Dim d As New GALTEVIO.Framework.DAL
    d.RemoveParameters (False)
    d.AddParameter ("@CompanyKey", companyKey, 0, 0)
    d.AddParameter ("@EntityKey", voucherKey, 0, 0)
    Dim row = d.ExecuteDataRow (CommandType.Text, "SELECT CASE WHEN ISNULL(CreditCard, 0) = 1 THEN 'tVoucherCC' ELSE 'tVoucher' END FROM tVoucher (nolock) WHERE VoucherKey = @EntityKey AND CompanyKey = @CompanyKey")
    If row Is Nothing Then Return String.Empty
    Return Convert.ToString (row (0))
  End Function

  ''' <summary>
  ''' Turns POKind 0, 1 and 2 into the PO, IO and BC purchase order entities. A null kind is read as
  ''' -1 and, like any other value, yields an empty string, so access is denied.
  ''' </summary>
  Private Function PurchaseOrderAuthorizationEntity (purchaseOrderKey As Long) As String
    If purchaseOrderKey <= 0 Then Return String.Empty

    Dim d As New GALTEVIO.Framework.DAL
    d.RemoveParameters (False)
    d.AddParameter ("@CompanyKey", companyKey, 0, 0)
    d.AddParameter ("@EntityKey", purchaseOrderKey, 0, 0)
    Dim row = d.ExecuteDataRow (CommandType.Text, "SELECT POKind FROM tPurchaseOrder (nolock) WHERE PurchaseOrderKey = @EntityKey AND CompanyKey = @CompanyKey")
    If row Is Nothing Then Return String.Empty

    Select Case Convert.ToInt32 (u.OverrideNull (row (0), -1L))
      Case 0 : Return "tPurchaseOrderPO"
      Case 1 : Return "tPurchaseOrderIO"
      Case 2 : Return "tPurchaseOrderBC"
      Case Else : Return String.Empty
    End Select
  End Function

  ''' <summary>
  ''' Converts every row in table order with no scope filtering; a null table gives an empty list.
  ''' </summary>
  Public Function BuildAttachmentList (rows As DataTable) As ArrayList
    Dim results As New ArrayList
    If rows Is Nothing Then Return results
    For Each row As DataRow In rows.Rows
      results.Add (BuildAttachment (row))
    Next
    Return results
  End Function

  ''' <summary>
  ''' Accepts a mixed sequence: DataRow and ASObject items are converted and anything else is
  ''' skipped.
  ''' </summary>
  Public Function BuildAttachmentList (items As IEnumerable) As ArrayList
    Dim results As New ArrayList
    If items Is Nothing Then Return results

    For Each row In items
      Dim dataRow As DataRow = TryCast (row, DataRow)
      If dataRow IsNot Nothing Then
        results.Add (BuildAttachment (dataRow))
      Else
        Dim asRow As ASObject = TryCast (row, ASObject)
        If asRow IsNot Nothing Then results.Add (BuildAttachment (asRow))
      End If
    Next

    Return results
  End Function

  ''' <summary>
  ''' Writes attachment data onto a record in place. Header-scope rows become record("attachments"),
  ''' per-scope counts go into attachmentSummary, and, depending on the normalized entity, the
  ''' remaining rows are placed on matching detail items or grouped by owner. A null table still
  ''' writes an empty list and zero counts.
  ''' </summary>
  Public Sub ApplyAttachmentsToRecord (entity As String, record As ASObject, rows As DataTable)
    If record Is Nothing Then Return

    Dim headerAttachments As New ArrayList
    If rows IsNot Nothing Then
      For Each row As DataRow In rows.Rows
        If AttachmentScope (row) = "header" Then headerAttachments.Add (BuildAttachment (row))
      Next
    End If

    record ("attachments") = headerAttachments

    Dim counts As New ASObject
    counts ("headerCount") = headerAttachments.Count
    ' These counts compare scope ignoring case, while the header filter above compares it exactly.
    counts ("detailCount") = AttachmentCount (rows, "detail")
    counts ("reviewCommentCount") = AttachmentCount (rows, "reviewComment")
    ' Counts every row whatever its scope, so it can exceed the sum of the three scoped counts
    ' when rows carry other scope values.
    counts ("totalCount") = If (rows Is Nothing, 0, rows.Rows.Count)
    record ("attachmentSummary") = counts

    ' Entities not listed here, such as timesheets, receive only the header list and the summary.
    Select Case NormalizeEntity (entity)
      Case "tExpenseEnvelope"
        AttachRowsToCollection (record, "expenseReceipts", {"expenseReceiptKey"}, "detail", "ExpenseReceipt", rows)
      Case "tVoucher"
        AttachRowsToCollection (record, "lines", {"voucherDetailKey"}, "detail", "tVoucherDetail", rows)
      Case "tPurchaseOrder"
        AttachRowsToCollection (record, "lines", {"purchaseOrderDetailKey"}, "detail", "tPurchaseOrderDetail", rows)
      Case "tReviewDeliverable"
        record ("reviewCommentAttachmentGroups") = BuildAttachmentGroups (rows, "reviewComment")
      Case "Task"
        record ("taskAssignmentAttachmentGroups") = BuildAttachmentGroups (rows, "detail")
    End Select
  End Sub

  ''' <summary>
  ''' A column missing from the table is read as Nothing, so optional fields fall back to their
  ''' defaults in the shared builder.
  ''' </summary>
  Public Function BuildAttachment (row As DataRow) As ASObject
    Return BuildAttachment (Function (name As String) If (row.Table.Columns.Contains (name), row (name), Nothing))
  End Function

  Public Function BuildAttachment (source As ASObject) As ASObject
    Return BuildAttachment (Function (name As String) If (source.ContainsKey (name), source (name), Nothing))
  End Function

  ''' <summary>
  ''' Shared builder behind both public overloads. The owner key and entity fall back from OwnerKey
  ''' and OwnerEntity to EntityKey and AssociatedEntity. Keys are sent only in encrypted form, and
  ''' an owner key of zero is sent as Nothing. Image detection looks only at the extension, and only
  ''' images get a thumbnail URL and size.
  ''' </summary>
  Private Function BuildAttachment (value As Func (Of String, Object)) As ASObject
    Dim attachmentKey As Long = Convert.ToInt64 (u.OverrideNull (value ("AttachmentKey"), 0L))
    Dim fileName As String = Convert.ToString (u.OverrideNull (value ("FileName"), String.Empty))
    Dim isImage As Boolean = IsImageFile (fileName)
    Dim ownerKey As Long = Convert.ToInt64 (u.OverrideNull (value ("OwnerKey"), u.OverrideNull (value ("EntityKey"), 0L)))
    Dim ownerEntity As String = PublicOwnerEntity (Convert.ToString (u.OverrideNull (value ("OwnerEntity"), u.OverrideNull (value ("AssociatedEntity"), String.Empty))))

    Dim result As New ASObject
    result ("attachmentKey") = API.APIBase.Encrypt (attachmentKey.ToString ())
    result ("fileName") = fileName
    result ("comments") = Convert.ToString (u.OverrideNull (value ("Comments"), String.Empty))
    result ("size") = Convert.ToInt64 (u.OverrideNull (value ("Size"), 0L))
    result ("dateAdded") = If (value ("DateAdded") IsNot Nothing AndAlso Not IsDBNull (value ("DateAdded")), value ("DateAdded"), Nothing)
    ' The content type is guessed from the file name extension, not from the stored bytes.
    result ("contentType") = MimeMapping.GetMimeMapping (fileName)
    result ("isImage") = isImage
    result ("thumbnailSize") = If (isImage, ThumbnailSize, 0)
    result ("thumbnailUrl") = If (isImage, ApiUrl ("thumbnail", attachmentKey), Nothing)
    result ("contentUrl") = ApiUrl ("content", attachmentKey)
    ' Falls back to "header" when no scope is supplied, matching AttachmentScope for DataRows.
    result ("scope") = Convert.ToString (u.OverrideNull (value ("AttachmentScope"), "header"))
    result ("ownerEntity") = ownerEntity
    result ("ownerKey") = If (ownerKey > 0, API.APIBase.Encrypt (ownerKey.ToString ()), Nothing)
    Return result
  End Function

  ''' <summary>
  ''' Groups rows of one scope and owner entity by owner key, then sets an attachments list on each
  ''' ASObject item of the named collection. Items with no match or no readable key get a fresh
  ''' empty list. A missing or non-enumerable collection leaves the record unchanged.
  ''' </summary>
  Private Sub AttachRowsToCollection (record As ASObject, collectionName As String, keyNames As String (), scope As String, ownerEntity As String, rows As DataTable)
    If Not record.ContainsKey (collectionName) Then Return

    Dim items As IEnumerable = TryCast (record (collectionName), IEnumerable)
    If items Is Nothing Then Return

    Dim grouped As New Dictionary (Of Long, ArrayList)
    If rows IsNot Nothing Then
      For Each row As DataRow In rows.Rows
        ' The owner entity comparison ignores case, so a row with OwnerEntity "expensereceipt"
        ' still matches "ExpenseReceipt".
        If AttachmentScope (row) <> scope OrElse Not String.Equals (Convert.ToString (row ("OwnerEntity")), ownerEntity, StringComparison.OrdinalIgnoreCase) Then Continue For

        Dim ownerRecordKey As Long = Convert.ToInt64 (u.OverrideNull (row ("OwnerKey"), row ("EntityKey")))
        If Not grouped.ContainsKey (ownerRecordKey) Then grouped (ownerRecordKey) = New ArrayList
        grouped (ownerRecordKey).Add (BuildAttachment (row))
      Next
    End If

    For Each row In items
      Dim item As ASObject = TryCast (row, ASObject)
      If item Is Nothing Then Continue For

      Dim recordKey As Long = RecordEntityKey (item, keyNames)
      ' Items that share the same key receive the same ArrayList instance.
      item ("attachments") = If (recordKey > 0 AndAlso grouped.ContainsKey (recordKey), grouped (recordKey), New ArrayList)
    Next
  End Sub

  ''' <summary>
  ''' Builds one group for each distinct owner entity and key among rows of the given scope, keeping
  ''' groups in the order each was first seen. The dictionary key joins the public entity name and
  ''' the numeric key, for example "reviewComment|42".
  ''' </summary>
  Private Function BuildAttachmentGroups (rows As DataTable, scope As String) As ArrayList
    Dim results As New ArrayList
    If rows Is Nothing Then Return results

    Dim groups As New Dictionary (Of String, ASObject) (StringComparer.OrdinalIgnoreCase)
    For Each row As DataRow In rows.Rows
      If AttachmentScope (row) <> scope Then Continue For

      Dim ownerRecordKey As Long = Convert.ToInt64 (u.OverrideNull (row ("OwnerKey"), row ("EntityKey")))
      Dim ownerEntity As String = PublicOwnerEntity (Convert.ToString (row ("OwnerEntity")))
      Dim groupKey As String = ownerEntity & "|" & ownerRecordKey.ToString ()

      If Not groups.ContainsKey (groupKey) Then
        Dim group As New ASObject
        group ("scope") = scope
        group ("ownerEntity") = ownerEntity
        group ("ownerKey") = If (ownerRecordKey > 0, API.APIBase.Encrypt (ownerRecordKey.ToString ()), Nothing)
        group ("attachments") = New ArrayList
        groups (groupKey) = group
        results.Add (group)
      End If

      CType (groups (groupKey) ("attachments"), ArrayList).Add (BuildAttachment (row))
    Next

    Return results
  End Function

  ''' <summary>
  ''' Finds the first listed key name present on the item, comparing names without case, and reads
  ''' its value as an encrypted key. If decryption throws, the raw text is parsed as a plain number.
  ''' An empty or unparseable value returns 0 at once, without trying later key names.
  ''' </summary>
  Private Function RecordEntityKey (item As ASObject, keyNames As String ()) As Long
    For Each keyName As String In keyNames
      For Each entry In item
        Dim pair = CType (entry, DictionaryEntry)
        If Not String.Equals (Convert.ToString (pair.Key), keyName, StringComparison.OrdinalIgnoreCase) Then Continue For

        Dim encryptedKey As String = Convert.ToString (u.OverrideNull (pair.Value, String.Empty))
        If encryptedKey.Length = 0 Then Return 0

        Try
          Return Convert.ToInt64 (API.APIBase.Decrypt (encryptedKey))
        Catch
          Dim parsedKey As Long
          If Long.TryParse (encryptedKey, parsedKey) Then Return parsedKey
          Return 0
        End Try
      Next
    Next

    Return 0
  End Function

  ''' <summary>
  ''' A null row, a table without the AttachmentScope column, or a null value all count as header
  ''' scope.
  ''' </summary>
  Private Shared Function AttachmentScope (row As DataRow) As String
    If row Is Nothing OrElse Not row.Table.Columns.Contains ("AttachmentScope") OrElse row.IsNull ("AttachmentScope") Then Return "header"
    Return Convert.ToString (row ("AttachmentScope"))
  End Function

  Private Shared Function AttachmentCount (rows As DataTable, scope As String) As Integer
    If rows Is Nothing Then Return 0

    Dim result As Integer = 0
    For Each row As DataRow In rows.Rows
      If String.Equals (AttachmentScope (row), scope, StringComparison.OrdinalIgnoreCase) Then result += 1
    Next
    Return result
  End Function

  ''' <summary>
  ''' Maps internal owner table names to the names sent to clients. Any other owner, including
  ''' header-level entities, is reported as "header".
  ''' </summary>
  Private Shared Function PublicOwnerEntity (entity As String) As String
    Select Case entity.ToLowerInvariant ()
      Case "expensereceipt" : Return "expenseReceipt"
      Case "tvoucherdetail" : Return "voucherDetail"
      Case "tpurchaseorderdetail" : Return "purchaseOrderDetail"
      Case "treviewcomment" : Return "reviewComment"
      Case "taskassignment" : Return "taskAssignment"
      Case Else : Return "header"
    End Select
  End Function

  ''' <summary>
  ''' Builds a download URL from the company's storage settings, in the form each provider type
  ''' requires. An unknown type gives an empty string, which GetThumbnail treats as having no
  ''' source.
  ''' </summary>
  Public Function GetContentUrl (row As DataRow) As String
    Dim path As String = Convert.ToString (u.OverrideNull (row ("Path"), String.Empty))
    Dim fileName As String = Convert.ToString (u.OverrideNull (row ("FileName"), String.Empty))
    Dim fileId As String = Convert.ToString (u.OverrideNull (row ("FileID"), String.Empty))

    Dim webDAVServerOptions = f.GetWebDAVServerOptions (companyKey, 0L)

    ' Reads the current HTTP context, so this only works while a web request is being handled.
    Dim context = Current
    Dim server As HttpServerUtility = context.Server

    Select Case webDAVServerOptions.type
      Case GALTEVIO.Framework.WebDAV.ServerType.DORLEMEX, GALTEVIO.Framework.WebDAV.ServerType.NetGain
        ' Path and file name are escaped as one value, keeping each "/" as a separator.
        Return u.EndsWith (webDAVServerOptions.serverURL, "/") & "attachments/" & Uri.EscapeDataString (u.EndsWith (path, "/") & fileName).Replace ("%2F", "/") & "?a=" & u.Encrypt ("0|" & companyKey, True, False, False)
      Case GALTEVIO.Framework.WebDAV.ServerType.Box
        Dim boxDav As New GALTEVIO.Framework.BoxWebDav (userKey, companyKey, server, webDAVServerOptions, Nothing)
        ' When the row stores no file id, the file is looked up by folder path and name. If that
        ' also finds nothing, the result is an empty string.
        If String.IsNullOrWhiteSpace (fileId) Then
          Dim folder = boxDav.getFolderByPath (boxDav.pathEndsWith ("attachments", False) & path, True)
          If folder IsNot Nothing Then fileId = boxDav.getFileID (folder.id, fileName)
        End If
        Return If (String.IsNullOrWhiteSpace (fileId), String.Empty, boxDav.getDownloadLink (fileId, False, False))
      Case GALTEVIO.Framework.WebDAV.ServerType.DropBox
        ' Here the whole path is URL-encoded with the server encoder, slashes included, unlike the
        ' DORLEMEX branch above.
        Return GALTEVIO.Framework.DropBoxWebDAV.downloadURL ("attachments/" & server.UrlEncode (u.EndsWith (path, "/") & fileName), webDAVServerOptions)
      ' Amazon S3 and every numeric server type of 100 or more share the same link builder.
      Case GALTEVIO.Framework.WebDAV.ServerType.AmazonS3, Is >= 100
        Dim amazonWD = GALTEVIO.Framework.AmazonWebDAV.getAmazonWD (userKey, companyKey, server, webDAVServerOptions, Nothing)
        Return amazonWD.getDownloadLink ("attachments/" & u.EndsWith (path, "/") & fileName, False, False)
      Case Else
        Return String.Empty
    End Select
  End Function

  ''' <summary>
  ''' Returns a thumbnail for image attachments, or Nothing for non-images, for an empty source URL
  ''' or for empty output. A cached file younger than CacheDays is returned as it is. Otherwise the
  ''' image is taken unchanged from the provider's thumbnail URL, or from the content URL after
  ''' ResizeImage, and is cached before it is returned. Download and decode errors are not caught
  ''' and propagate to the caller.
  ''' </summary>
  Public Function GetThumbnail (row As DataRow) As AttachmentThumbnail
    Dim fileName As String = Convert.ToString (u.OverrideNull (row ("FileName"), String.Empty))
    If Not IsImageFile (fileName) Then Return Nothing

    Dim cachePath As String = GetCachePath (row)
    If File.Exists (cachePath) AndAlso File.GetLastWriteTimeUtc (cachePath).AddDays (CacheDays) > DateTime.UtcNow Then Return New AttachmentThumbnail (File.ReadAllBytes (cachePath), DetectImageContentType (cachePath))

    Dim source As Byte ()
    Dim thumbnail As Byte ()

    Dim providerThumbnailUrl As String = GetProviderThumbnailUrl (row)
    Dim fromProvider As Boolean = Not String.IsNullOrWhiteSpace (providerThumbnailUrl)
    Dim sourceUrl As String = If (fromProvider, providerThumbnailUrl, GetContentUrl (row))
    ' The source is empty when the provider type is unknown or a Box file cannot be located.
    If String.IsNullOrWhiteSpace (sourceUrl) Then Return Nothing

    source = DownloadBytes (sourceUrl)
    ' Provider output is stored as downloaded, so it may not be JPEG; that is why the content type
    ' is detected from the bytes at the end.
    thumbnail = If (fromProvider, source, ResizeImage (source))
    If thumbnail Is Nothing OrElse thumbnail.Length = 0 Then Return Nothing

    Dim cacheDirectory As String = Path.GetDirectoryName (cachePath)
    Directory.CreateDirectory (cacheDirectory)
    ' The thumbnail is written to a uniquely named temporary file and then moved into place, so
    ' the cache file appears only once it is fully written.
    Dim cacheTempPath As String = cachePath & "." & Guid.NewGuid.ToString ("N") & ".tmp"
    File.WriteAllBytes (cacheTempPath, thumbnail)
    Try
      Try
        If File.Exists (cachePath) Then File.Delete (cachePath)
        File.Move (cacheTempPath, cachePath)
      Catch exception As IOException
        If Not File.Exists (cachePath) Then Throw
      End Try
    Finally
      ' Removes the temporary file when the move did not consume it.
      If File.Exists (cacheTempPath) Then File.Delete (cacheTempPath)
    End Try
    ' Expired entries are pruned only after a new thumbnail is written, never on cache hits.
    RemoveExpiredCacheFiles (cacheDirectory)

    Return New AttachmentThumbnail (thumbnail, DetectImageContentType (thumbnail))
  End Function

  ''' <summary>
  ''' Tests the extension only, ignoring case; a name without an extension returns False.
  ''' </summary>
  Public Shared Function IsImageFile (fileName As String) As Boolean
    Select Case Path.GetExtension (fileName).TrimStart ("."c).ToLowerInvariant ()
      Case "jpg", "jpeg", "png", "gif", "bmp", "tif", "tiff" : Return True
      Case Else : Return False
    End Select
  End Function

  ''' <summary>
  ''' Builds an absolute API URL from the current request's scheme, host and port plus the
  ''' application path. An application path of "/app/" is trimmed to "/app", while "/" or a blank
  ''' path becomes empty, so no double slash appears. The attachment key is encrypted and then
  ''' URL-encoded.
  ''' </summary>
  Private Function ApiUrl (action As String, attachmentKey As Long) As String
    Dim request As HttpRequest = Current.Request
    Dim applicationPath As String = Convert.ToString (request.ApplicationPath)
    Dim basePath As String = (If (Not String.IsNullOrWhiteSpace (applicationPath) AndAlso applicationPath <> "/", applicationPath.TrimEnd ("/"c), String.Empty))
    Dim routePath As String = basePath & "/api/beta1/attachments/" & action
    Dim origin As String = request.Url.GetLeftPart (UriPartial.Authority)
    Return origin & routePath & "?attachmentKey=" & HttpUtility.UrlEncode (API.APIBase.Encrypt (attachmentKey.ToString ()))
  End Function

  ''' <summary>
  ''' Returns a ready-made thumbnail URL when the storage setup offers one, and an empty string
  ''' otherwise, in which case GetThumbnail resizes the full file itself. An error entry in the
  ''' storage info also yields an empty string.
  ''' </summary>
  Private Function GetProviderThumbnailUrl (row As DataRow) As String
    Dim webDAVInfo As ASObject = GALTEVIO.Framework.WebDAVUtils.initWebdav (companyKey, userKey, 0L)
    If webDAVInfo Is Nothing OrElse webDAVInfo.ContainsKey ("error") Then Return String.Empty

    Dim webDAVServerOptions = New GALTEVIO.Framework.WebDAVServerOptions (Convert.ToString (webDAVInfo ("webDAVServerOptions")))
    Dim path As String = Convert.ToString (u.OverrideNull (row ("Path"), String.Empty))
    Dim fileName As String = Convert.ToString (u.OverrideNull (row ("FileName"), String.Empty))
    Dim fullPath As String = "attachments/" & u.EndsWith (path, "/") & fileName

    ' DORLEMEX and Mac servers build their own thumbnail URL at ThumbnailSize on both sides.
    If webDAVServerOptions.isDORLEMEX OrElse webDAVServerOptions.isMac Then
      Return GALTEVIO.Framework.WebDAVUtils.getImageThumbnailURL (fullPath, ThumbnailSize, ThumbnailSize, userKey, companyKey, 0L)
    End If

    ' For Amazon storage, a configured image function is asked for a square of ThumbnailSize, with
    ' the query "?width=320&height=320&imageBucket=" followed by the URL-encoded bucket name.
    ' Without a function name, the caller falls back to resizing.
    If webDAVServerOptions.isAmazon AndAlso webDAVInfo.ContainsKey ("amazonLambdaFunction") Then
      Dim amazonLambdaFunction As String = Convert.ToString (webDAVInfo ("amazonLambdaFunction"))
      If Not String.IsNullOrWhiteSpace (amazonLambdaFunction) Then
        Dim amazonPathPrefix As String = Convert.ToString (u.OverrideNull (webDAVInfo ("amazonPathPrefix"), String.Empty))
        Dim amazonBucket As String = Convert.ToString (u.OverrideNull (webDAVInfo ("amazonBucket"), String.Empty))
        Return u.EndsWith (amazonLambdaFunction, "/") & amazonPathPrefix & fullPath & "?width=" & ThumbnailSize & "&height=" & ThumbnailSize & "&imageBucket=" & HttpUtility.UrlEncode (amazonBucket)
      End If
    End If

    Return String.Empty
  End Function

  ''' <summary>
  ''' Derives a stable cache name by hashing every value that affects the thumbnail, joined with
  ''' "|": processor version, company, attachment key, path, file name, size, date added and
  ''' ThumbnailSize. A change to any of them gives a different 64-character lowercase hex name, so
  ''' stale thumbnails are simply no longer found.
  ''' </summary>
  Private Function GetCachePath (row As DataRow) As String
    Dim material As String = String.Join ("|", ProcessorVersion, companyKey.ToString (), Convert.ToString (u.OverrideNull (row ("AttachmentKey"), 0L)), Convert.ToString (u.OverrideNull (row ("Path"), String.Empty)), Convert.ToString (u.OverrideNull (row ("FileName"), String.Empty)), Convert.ToString (u.OverrideNull (row ("Size"), 0L)), Convert.ToString (u.OverrideNull (row ("DateAdded"), String.Empty)), ThumbnailSize.ToString ())
    Dim cacheName As String

    Using sha As SHA256 = SHA256.Create
      cacheName = BitConverter.ToString (sha.ComputeHash (Encoding.UTF8.GetBytes (material))).Replace ("-", String.Empty).ToLowerInvariant
    End Using

    ' Files live under the FileRoot setting, in a per-company _apiThumbnailCache folder, with the
    ' .img extension that RemoveExpiredCacheFiles matches.
    Return Path.Combine (u.EndsWith (u.GetAppSetting ("FileRoot"), "\"), companyKey.ToString (), "_apiThumbnailCache", cacheName & ".img")
  End Function

  ''' <summary>
  ''' Downloads a URL into memory with 30-second request and read timeouts and follows redirects. A
  ''' declared Content-Length over the cap fails before reading. Because that header can be absent
  ''' (-1) or inaccurate, the running total is also checked after each 81,920-byte read. Oversized
  ''' input raises InvalidDataException, and HTTP failures surface from GetResponse as WebException.
  ''' </summary>
  Public Shared Function DownloadBytes (url As String) As Byte ()
    Dim request As HttpWebRequest = CType (WebRequest.Create (url), HttpWebRequest)
    request.Timeout = 30000
    request.ReadWriteTimeout = 30000
    request.AllowAutoRedirect = True

    Using response As HttpWebResponse = CType (request.GetResponse, HttpWebResponse)
      If response.ContentLength > MaximumSourceBytes Then Throw New InvalidDataException ("Attachment image is too large to thumbnail.")

      Using responseStream As Stream = response.GetResponseStream
        Using memory As New MemoryStream
          Dim buffer (81919) As Byte
          Dim totalBytes As Long = 0

          Do
            Dim bytesRead As Integer = responseStream.Read (buffer, 0, buffer.Length)
            If bytesRead = 0 Then Exit Do

            totalBytes += bytesRead
            If totalBytes > MaximumSourceBytes Then Throw New InvalidDataException ("Attachment image is too large to thumbnail.")

            memory.Write (buffer, 0, bytesRead)
          Loop

          Return memory.ToArray
        End Using
      End Using
    End Using
  End Function

  ''' <summary>
  ''' Decodes the image with validation, rejects images over MaximumImagePixels, and scales the
  ''' image to fit within ThumbnailSize on both sides while keeping its aspect ratio. The scale is
  ''' capped at 1, so smaller images are not enlarged. For example, 1600 x 900 gets a scale of
  ''' min(0.2, 0.3556) = 0.2 and becomes 320 x 180. Output is a 24-bit JPEG on white, so
  ''' transparency is flattened to white.
  ''' </summary>
  Public Shared Function ResizeImage (source As Byte ()) As Byte ()
    Using sourceStream As New MemoryStream (source)
      Using sourceImage As Image = Image.FromStream (sourceStream, True, True)
        ' Width and height are widened to Long before multiplying, so large dimensions cannot
        ' overflow Integer.
        If CLng (sourceImage.Width) * CLng (sourceImage.Height) > MaximumImagePixels Then Throw New InvalidDataException ("Attachment image dimensions are too large to thumbnail.")

        Dim scale As Double = Math.Min (1.0, Math.Min (ThumbnailSize / sourceImage.Width, ThumbnailSize / sourceImage.Height))
        ' Math.Max keeps each side at least 1 pixel. For example, a 10000 x 10 strip has a scale
        ' of 0.032, giving a height of 0.32, which rounds to 0 and is raised to 1.
        Dim width As Integer = Math.Max (1, CInt (sourceImage.Width * scale))
        Dim height As Integer = Math.Max (1, CInt (sourceImage.Height * scale))

        Using thumbnail As New Bitmap (width, height, PixelFormat.Format24bppRgb)
          Using canvas As Graphics = Graphics.FromImage (thumbnail)
            canvas.Clear (Color.White)
            canvas.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            canvas.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            canvas.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            canvas.DrawImage (sourceImage, 0, 0, width, height)

            Using destination As New MemoryStream
              thumbnail.Save (destination, ImageFormat.Jpeg)
              Return destination.ToArray
            End Using
          End Using
        End Using
      End Using
    End Using
  End Function

  ''' <summary>
  ''' Reads the whole file to examine its leading bytes.
  ''' </summary>
  Public Shared Function DetectImageContentType (path As String) As String
    Return DetectImageContentType (File.ReadAllBytes (path))
  End Function

  ''' <summary>
  ''' Compares the leading bytes with the signatures tested below and falls back to image/jpeg for
  ''' anything else, including Nothing or arrays shorter than four bytes.
  ''' </summary>
  Public Shared Function DetectImageContentType (bytes As Byte ()) As String
    If bytes IsNot Nothing AndAlso bytes.Length >= 4 Then
      If bytes (0) = &H89 AndAlso bytes (1) = &H50 AndAlso bytes (2) = &H4E AndAlso bytes (3) = &H47 Then Return "image/png"
      If bytes (0) = &H47 AndAlso bytes (1) = &H49 AndAlso bytes (2) = &H46 Then Return "image/gif"
      If bytes (0) = &H42 AndAlso bytes (1) = &H4D Then Return "image/bmp"
      ' AndAlso binds more tightly than OrElse, so this line accepts either of two two-byte
      ' prefixes.
      If bytes (0) = &H49 AndAlso bytes (1) = &H49 OrElse bytes (0) = &H4D AndAlso bytes (1) = &H4D Then Return "image/tiff"
    End If

    Return "image/jpeg"
  End Function

  ''' <summary>
  ''' Deletes .img files not written for more than three times CacheDays. Delete failures are
  ''' swallowed, so a file that cannot be removed does not fail the thumbnail request.
  ''' </summary>
  Private Shared Sub RemoveExpiredCacheFiles (cacheDirectory As String)
    For Each path As String In Directory.GetFiles (cacheDirectory, "*.img")
      If File.GetLastWriteTimeUtc (path).AddDays (3 * CacheDays) < DateTime.UtcNow Then
        Try : File.Delete (path) : Catch : End Try
      End If
    Next
  End Sub
End Class
End Namespace
