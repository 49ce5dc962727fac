' Handles the remote calls behind requests for quote. Each public function takes an ASObject
' request and runs initRequest. It then checks the quote_edit or quote_createpo right with
' hasRight and record access with checkAccess, reads its inputs from parms, writes results into
' data or response, and returns setResponse(). Writes call stored procedures for the quote header,
' vendor replies and line items, then save any custom fields against the new or existing key.
' Sending or recalling a quote emails the reply contacts and moves the quote status through
' UpdateStatus, which also raises a realtime quoteUpdated notification. createPO turns one vendor
' reply into a purchase order header plus one line per reply row, picking one of six quantity
' column sets.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
	Public Class RequestForQuote
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		
		''' <summary>
		''' Packs quoteKey and isDeleted into an ASObject and raises a "quoteUpdated" realtime
		''' notification for the current company and logged user. Callers use it after a successful
		''' header or line update, after every status change through UpdateStatus, and after a
		''' delete with isDeleted set to True.
		''' </summary>
		Private Sub quoteUpdatedRTN(ByVal quoteKey As Int64, Optional ByVal isDeleted As Boolean = False)

			Dim realTimeUtil As GALTEVIO.Framework.Utilities = New GALTEVIO.Framework.Utilities
			Dim params As ASObject = New ASObject

			params("quoteKey") = quoteKey
			params("isDeleted") = isDeleted
			realTimeUtil.realTimeNotification(companyKey, loggedUserKey, "quoteUpdated", params)
		End Sub

		''' <summary>
		''' Returns only the setup package. After initRequest and the quote_edit right pass,
		''' packageSetup runs only when loaded("loaded") is False, so a call from a client that is
		''' already loaded sends back no setup data.
		''' </summary>
		Public Function init(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim allResponsePackaged As String = ""

			Dim allDataPackaged As String = "quote_edit,adminsetup_glcompanyaccess"
			Dim allParmsPackaged As String = "RestrictToGLCompany,ShowICTSetup,RequireOffice,RequireClasses,UseDepartment,ProjectNumStyle"


			If loaded("loaded") = False Then
				packageSetup(data, allResponsePackaged, allDataPackaged, allParmsPackaged)
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Prepares the blank new-quote screen. It returns the setup package, the company's
		''' purchase order types as "poTypes", the default header and footer standard text keys and
		''' names from the company preference row, and the project when a key is passed and
		''' accessible.
		''' </summary>
		Public Function loadAddRequestForQuote(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim allResponsePackaged As String = ""

			Dim allDataPackaged As String = "quote_edit,adminsetup_glcompanyaccess"
			Dim allParmsPackaged As String = "RestrictToGLCompany,ShowICTSetup,RequireOffice,RequireClasses,UseDepartment,ProjectNumStyle"

			If loaded("loaded") = False Then

				packageSetup(data, allResponsePackaged, allDataPackaged, allParmsPackaged)

			End If

			' Parameters are cleared first because the parameter list carries over between calls;
			' sptPurchaseOrderTypeGetList must see only @CompanyKey.
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			addTable(db.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes", "")

			' The four defaults are written before any lookup, so the client always receives these
			' keys even when there is no preference row or neither standard text is found.
			CType(data, Hashtable)("HeaderTextKey") = 0
			CType(data, Hashtable)("FooterTextKey") = 0
			CType(data, Hashtable)("StandardHeaderTextName") = ""
			CType(data, Hashtable)("StandardFooterTextName") = ""
			Dim dr As DataRow = fw.GetPreferenceRow(companyKey)
			If dr IsNot Nothing Then
				' The preference row's POHeaderStandardTextKey and POFooterStandardTextKey become
				' the quote's starting header and footer text keys.
				CType(data, Hashtable)("HeaderTextKey") = u.OverrideNull(dr("POHeaderStandardTextKey"), 0)
				CType(data, Hashtable)("FooterTextKey") = u.OverrideNull(dr("POFooterStandardTextKey"), 0)
				' A header key that is not above 0 skips the lookup, so StandardHeaderTextName
				' stays blank.
				If u.OverrideBlank(CType(data, Hashtable)("HeaderTextKey"), 0) > 0 Then
					db.RemoveParameters()
					db.AddParameter("@headerTextKey", u.OverrideBlank(CType(data, Hashtable)("HeaderTextKey"), 0))
					' Parameterized lookup of the standard text by key; its TextName is copied
					' only when db.Populated reports a row.
					Dim sSQL As String = "select * from tStandardText (nolock) where StandardTextKey = @headerTextKey"
					Dim drStandardHeaderText As DataRow = db.ExecuteDataRow(CommandType.Text, sSQL)
					If db.Populated Then
						CType(data, Hashtable)("StandardHeaderTextName") = u.OverrideNull(drStandardHeaderText("TextName"), "")
					End If
				End If
				' Same lookup for the footer key, run with its own parameter list so the header
				' parameter does not carry over.
				If u.OverrideBlank(CType(data, Hashtable)("FooterTextKey"), 0) > 0 Then
					db.RemoveParameters()
					db.AddParameter("@footerTextKey", u.OverrideBlank(CType(data, Hashtable)("FooterTextKey"), 0))
					Dim sSQL As String = "select * from tStandardText (nolock) where StandardTextKey = @footerTextKey"
					Dim drStandardFooterText As DataRow = db.ExecuteDataRow(CommandType.Text, sSQL)
					If db.Populated Then
						CType(data, Hashtable)("StandardFooterTextName") = u.OverrideNull(drStandardFooterText("TextName"), "")
					End If
				End If
			End If

			' ProjectKey is optional. When it is above 0 and checkAccess on tProject fails,
			' "project" is left out of data rather than the whole call being denied.
			Dim projectKey As Long = u.OverrideBlank(CType(parms, Hashtable)("ProjectKey"), 0)

			If projectKey > 0 Then
				If checkAccess("tProject", projectKey) Then
					CType(data, Hashtable)("project") = u.getASObjectFromDataRow(fw.GetProjectRow(projectKey))
				End If
			End If

			Return setResponse()

		End Function

		Public Enum QuoteStatus
			NotSent = 1
			SentPendingReplies = 2
			Closed = 3
			SentNotAllRepliesCompleted = 4
		End Enum

		''' <summary>
		''' Reply states passed to sptQuoteReplyChangeStatus. updateQuoteReplyDetail resets a reply
		''' to ReplyNotFinalized (2) after every cost save.
		''' </summary>
		Public Enum ReplyStatus
			ReplyNotCompleted = 1
			ReplyNotFinalized = 2
			Replycompleted = 3
		End Enum

		''' <summary>
		''' Searches the company's quotes by searchText, optionally narrowed to one project. No
		''' right check runs beyond initRequest.
		''' </summary>
		Public Function getList(ByVal request As ASObject) As ASObject

			If initRequest(request, True) = False Then Return response

			Dim myString As String = u.OverrideBlank(CType(parms, Hashtable)("searchText"))
			' A missing projectKey becomes 0 and is carried as the string "0" until the CType to
			' Long in the next call. The value must therefore be numeric for that conversion to
			' succeed.
			Dim projectTextKey As String = CStr(u.OverrideBlank(CType(parms, Hashtable)("projectKey"), 0))
			Dim Quotes As DataTable
			Quotes = searchQuotes(myString, CType(projectTextKey, Long))

			addTable(Quotes, "quotes", "")

			Return setResponse()

		End Function

		''' <summary>
		''' Runs sptQuoteGetListSearch for the current company with the project key and the search
		''' text passed through DBValue. Assigning to the function name is what returns the table.
		''' </summary>
		Private Function searchQuotes(ByVal SearchText As String, ByVal ProjectKey As Int64) As DataTable
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			db.AddParameter("@ProjectKey", ProjectKey)
			db.AddParameter("@Search", u.DBValue(SearchText))
			Dim dt As DataTable = db.ExecuteDataTable("sptQuoteGetListSearch")
			searchQuotes = dt

		End Function

		''' <summary>
		''' Loads everything the quote edit screen needs for one quote. The quote can be named
		''' directly by QuoteKey or through QuoteReplyKey. When a reply key above 0 resolves to a
		''' row, that reply's QuoteKey replaces the one passed in, and all access checks below run
		''' on the resolved key.
		''' </summary>
		Public Function getQuote(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim QuoteKey As Int64 = CType(parms, Hashtable)("QuoteKey")

			Dim QuoteReplyKey As Long = u.OverrideBlank(CType(parms, Hashtable)("QuoteReplyKey"), 0)
			If QuoteReplyKey > 0 Then
				db.RemoveParameters()
				db.AddParameter("@QuoteReplyKey", QuoteReplyKey)
				Dim dr As DataRow = db.ExecuteDataRow("sptQuoteReplyGet")
				If dr IsNot Nothing Then
					QuoteKey = u.OverrideNull(dr("QuoteKey"), 0)
				End If
			End If

			' A key of 0 or less is denied instead of loaded. This covers a missing QuoteKey
			' together with an unknown reply key.
			If QuoteKey <= 0 Then Return setResponseAccessDenied()
			If checkAccess("tQuote", QuoteKey) = False Then Return setResponseAccessDenied()
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim allResponsePackaged As String = ""

			Dim allDataPackaged As String = "quote_edit,quote_createpo,prjeditspecs,useActivities"
			Dim allParmsPackaged As String = "RestrictToGLCompany,ShowICTSetup,UseOffice,RequireOffice,UseDepartment,RequireDepartment,ProjectNumStyle,UseClass,RequireClasses,UseTasks,RequireTasks,RFQStatusChangeToSentAfterPrint,RFQShowProjectNumber,RFQRequireAttOnReply"

			If loaded("loaded") = False Then

				' The extra argument names additional setup sections. WebDAV is initialized only
				' on this first load, together with the setup package.
				packageSetup(data, allResponsePackaged, allDataPackaged, allParmsPackaged, "projectSpecSheets|requestForQuoteEdit")
				WebDAVUtils.initWebdav(companyKey, userKey, data)
			End If

			' @QuoteKey stays on the parameter list for sptQuoteGet, sptQuoteDetailGetList,
			' sptQuoteReplyGetList and sptQuoteReplyGetListDetail. No RemoveParameters may be
			' inserted between those four executes.
			db.RemoveParameters()
			db.AddParameter("@QuoteKey", QuoteKey)
			CType(data, Hashtable).Add("requestforquote", db.ExecuteASObject("sptQuoteGet"))
			Dim cfm As New CFManager
			' Header custom fields are loaded only when the quote's CustomFieldKey is above 0.
			' loadCF gets fieldset 0 plus that custom field key.
			If u.OverrideNull(CType(data, Hashtable)("requestforquote")("CustomFieldKey"), 0) > 0 Then
				CType(data, Hashtable)("requestforquote")("CF") = cfm.loadCF(0, CType(CType(data, Hashtable)("requestforquote")("CustomFieldKey"), Long), False, userKey)
			End If

			Dim dtQuoteItems As DataTable = db.ExecuteDataTable("sptQuoteDetailGetList")
			Dim cfmItem As New CFManager
			Dim i As Integer = 0
			Dim tempList As New ArrayList
			' Each line item row becomes an ASObject carrying its own "CF" entry, built from the
			' row's CustomFieldKey. A null key is passed as 0.
			For Each dr As DataRow In dtQuoteItems.Rows
				Dim o As New ASObject
				o = u.getASObjectFromDataRow(dr)
				o("CF") = cfm.loadCF(0, u.OverrideNull(dr("CustomFieldKey"), 0), False, userKey)
				tempList.Add(o)
				i = i + 1
			Next
			' The list is turned into an array before being stored, so the client receives
			' "quoteitems" as an array.
			CType(data, Hashtable)("quoteitems") = tempList.ToArray

			addTable(db.ExecuteDataTable("sptQuoteReplyGetList"), "quotevendors", "")
			addTable(db.ExecuteDataTable("sptQuoteReplyGetListDetail"), "quotevendorrepliesitem", "")

			' The parameter list is cleared here because the four quote queries above no longer
			' need @QuoteKey.
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)

			addTable(db.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes", "")

			' Field sets owned by the company for the associated entity "PO_Detail" are returned
			' as "poDetailTypes".
			db.RemoveParameters()
			db.AddParameter("@OwnerEntityKey", companyKey)
			db.AddParameter("@AssociatedEntity", "PO_Detail")

			addTable(db.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes", "")

			db.RemoveParameters()
			db.AddParameter("@quoteKey", QuoteKey)

			' Counts this quote's line items that are linked through tEstimateTaskExpense to an
			' estimate whose applicable status is not 4. The applicable status is ExternalStatus
			' when ExternalApprover is above 0, otherwise InternalStatus. For example,
			' ExternalApprover 7 with ExternalStatus 2 is counted, while a null ExternalApprover
			' with InternalStatus 4 is not.
			Dim sSQL As String = "SELECT COUNT(qd.QuoteDetailKey) FROM tQuoteDetail qd (NOLOCK) "
			sSQL += " INNER JOIN tQuote q (NOLOCK) ON q.QuoteKey = qd.QuoteKey "
			sSQL += " INNER JOIN tEstimateTaskExpense ete (NOLOCK) ON qd.QuoteDetailKey = ete.QuoteDetailKey "
			sSQL += " INNER JOIN tEstimate e (NOLOCK) ON ete.EstimateKey = e.EstimateKey "
			sSQL += " WHERE q.QuoteKey = @quoteKey"
			sSQL += " AND  NOT ((isnull(e.ExternalApprover, 0) > 0 AND e.ExternalStatus = 4 ) "
			sSQL += " OR (isnull(e.ExternalApprover, 0) = 0 AND e.InternalStatus = 4 )) "


			Dim iHasUnapprovedEstimate As Int64 = CType(db.ExecScalar(CommandType.Text, sSQL), Int64)
			' The flag is set only when the count is positive. Otherwise "hasUnapprovedEstimate"
			' is simply absent rather than False.
			If iHasUnapprovedEstimate > 0 Then

				CType(data, Hashtable)("hasUnapprovedEstimate") = True

			End If

			' The resolved key is echoed back, so a caller that passed only QuoteReplyKey learns
			' which quote was loaded.
			CType(data, Hashtable)("quoteKey") = QuoteKey

			Return setResponse()

		End Function

		''' <summary>
		''' Returns the header custom fields of a purchase order type. checkAccess runs before the
		''' key test, so a 0 key still goes through checkAccess. When the type is not found or has
		''' no HeaderFieldSetKey, FieldsetKey stays 0 and loadCF receives fieldset 0.
		''' </summary>
		Public Function getPOType(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim POTypeKey As Long = CType(parms, Hashtable)("purchaseOrderTypeKey")
			Dim FieldsetKey As Long

			If checkAccess("tPurchaseOrderType", POTypeKey) = False Then Return setResponseAccessDenied()

			If POTypeKey > 0 Then

				db.RemoveParameters()
				db.AddParameter("@PurchaseOrderTypeKey", POTypeKey)
				Dim dr As DataRow = db.ExecuteDataRow("sptPurchaseOrderTypeGet")
				If db.Populated Then
					FieldsetKey = u.OverrideNull(dr("HeaderFieldSetKey"), 0)
				End If

			End If

			Dim cfm As New CFManager
			CType(data, Hashtable)("CF") = cfm.loadCF(FieldsetKey, 0, False, userKey)

			Return setResponse()
		End Function

		''' <summary>
		''' Looks up an item by its ID within the company and writes the results into response
		''' rather than data. An empty itemID does nothing and reports no error, while an unknown ID
		''' adds an error message.
		''' </summary>
		Public Function getItemDescriptions(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim itemID As String = u.OverrideBlank(CType(parms, Hashtable)("itemID"), "")
			If itemID.Length > 0 Then
				Dim dr As DataRow = fw.GetItem(companyKey, itemID)
				If IsNothing(dr) Then

					u.ErrorAdd("The Item ID specified is invalid")

				Else
					' ShortDescription always comes from ItemName. LongDescription is written only
					' when StandardDescription is non-empty, so otherwise the key is absent.
					CType(response, Hashtable)("ShortDescription") = u.OverrideNull(dr("ItemName"))

					If u.OverrideNull(dr("StandardDescription")).Length > 0 Then
						CType(response, Hashtable)("LongDescription") = u.OverrideNull(dr("StandardDescription"))
					End If

				End If

			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Loads custom fields for the fieldset key sent by the client, with no custom field
		''' instance (key 0). Only initRequest guards this call.
		''' </summary>
		Public Function getLineTypeCF(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim FieldsetKey As Long = CType(parms, Hashtable)("fieldsetKey")

			Dim cfm As New CFManager
			CType(data, Hashtable)("CF") = cfm.loadCF(FieldsetKey, 0, False, userKey)

			Return setResponse()
		End Function

		''' <summary>
		''' Loads one vendor reply for the reply screen. The setup package is built before the
		''' permission check, and access is decided by userHasPermissionToQuote: either the
		''' quote_edit right or being the reply's contact.
		''' </summary>
		Public Function getReply(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			
			Dim allResponsePackaged As String = ""

			Dim allDataPackaged As String = "quote_edit"
			Dim allParmsPackaged As String = "RestrictToGLCompany,ShowICTSetup,RequireOffice,RequireClasses,UseDepartment,ProjectNumStyle,RFQRequireAttOnReply"


			If loaded("loaded") = False Then

				packageSetup(data, allResponsePackaged, allDataPackaged, allParmsPackaged)
				WebDAVUtils.initWebdav(companyKey, userKey, data)

			End If
			Dim QuoteReplyKey As Long = CType(parms, Hashtable)("QuoteReplyKey")
			If userHasPermissionToQuote(QuoteReplyKey) = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", QuoteReplyKey)
			' Hashtable.Add throws when the key already exists, so "quotereply",
			' "requestforquote", "quoteKey" and "projectKey" can each be added only once per
			' request.
			CType(data, Hashtable).Add("quotereply", db.ExecuteASObject("sptQuoteReplyGet"))

			' The quote and project keys come from the stored reply row, not from the client. If
			' the reply has no QuoteKey, the quote, its custom fields and the detail rows are
			' skipped, but quoteKey 0 and projectKey are still returned.
			Dim iQuoteKey As Int64 = u.OverrideNull(CType(data, Hashtable)("quotereply")("QuoteKey"), 0)
			Dim iProjectKey As Int64 = u.OverrideNull(CType(data, Hashtable)("quotereply")("ProjectKey"), 0)

			If iQuoteKey > 0 Then

				db.RemoveParameters()
				db.AddParameter("@QuoteKey", iQuoteKey)
				CType(data, Hashtable).Add("requestforquote", db.ExecuteASObject("sptQuoteGet"))
				Dim cfm As New CFManager
				' Header custom fields load only when the quote's CustomFieldKey is above 0.
				If u.OverrideBlank(CType(data, Hashtable)("requestforquote")("CustomFieldKey"), 0, "") > 0 Then
					CType(data, Hashtable)("requestforquote")("CF") = cfm.loadCF(0, CType(CType(data, Hashtable)("requestforquote")("CustomFieldKey"), Long), False, userKey)
				End If

				' sptQuoteVendorReplyGet needs both keys, so the parameter list is rebuilt with
				' the quote key and the reply key.
				db.RemoveParameters()
				db.AddParameter("@QuoteKey", iQuoteKey)
				db.AddParameter("@QuoteReplyKey", QuoteReplyKey)
				Dim dt As DataTable = db.ExecuteDataTable("sptQuoteVendorReplyGet")

				'Shift to new response object
				Dim cfmItem As New CFManager
				Dim al As New ArrayList
				' Each returned row becomes an ASObject with its own "CF" entry, and the whole
				' list is stored as the array "quotereplydetails".
				For Each dr As DataRow In dt.Rows
					Dim o As New ASObject
					o = u.getASObjectFromDataRow(dr)
					o("CF") = cfm.loadCF(0, u.OverrideNull(dr("CustomFieldKey"), 0), False, userKey)
					al.Add(o)

				Next

				CType(data, Hashtable)("quotereplydetails") = al.ToArray

			End If

			CType(data, Hashtable).Add("quoteKey", iQuoteKey)
			CType(data, Hashtable).Add("projectKey", iProjectKey)

			Return setResponse()
		End Function

		''' <summary>
		''' Returns the estimated task expenses of one project. A missing ProjectKey becomes 0 and
		''' is still passed to checkAccess on tProject before the quote_edit right is tested.
		''' </summary>
		Public Function getEstimatedExpenses(ByVal request As ASObject) As ASObject

			If initRequest(request, True) = False Then Return response

			Dim ProjectKey As Long = u.OverrideBlank(CType(parms, Hashtable)("ProjectKey"), 0)

			If checkAccess("tProject", ProjectKey) = False Then Return setResponseAccessDenied()

			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@ProjectKey", ProjectKey)
			addTable(db.ExecuteDataTable("sptEstimateTaskExpenseGetListByProject"), "estimatedexpenses", "")

			Return setResponse
		End Function

		''' <summary>
		''' Emails each vendor reply on the quote that has an email address, then sets the quote to
		''' SentPendingReplies (2). The status change, and with it the realtime notification,
		''' happens even when no reply had an address.
		''' </summary>
		Public Function sendQuote(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim QuoteKey As Int64 = CType(parms, Hashtable)("QuoteKey")
			Dim RepliesSentTo As String = ""
			Dim RepliesName As String = ""

			If checkAccess("tQuote", QuoteKey) = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@QuoteKey", QuoteKey)
			Dim dr As DataRow = db.ExecuteDataRow("sptQuoteGet")
			' The due date is the quote's DueDate. When that is blank, the value from
			' getCompanyEmailExpirationDaysDefault for the company is used instead.
			Dim DueDate As DateTime = u.OverrideBlank(dr("DueDate"), fw.getCompanyEmailExpirationDaysDefault(u.OverrideBlank(companyKey, 0)))
			' SendRepliesTo holds a user key. That user's Email and UserName are used only to word
			' the email subject.
			Dim RepliesToKey As Integer = u.OverrideBlank(dr("SendRepliesTo"), 0)
			If RepliesToKey >0 Then
				Dim drUser As DataRow = fw.GetUserRow(RepliesToKey)
				If drUser IsNot Nothing Then
					RepliesSentTo = u.OverrideBlank(drUser("Email"))
					RepliesName = u.OverrideBlank(drUser("UserName"))
				End If
			End If

			' Comparing against Nothing tests for the DateTime default value. A real date is moved
			' to 23:59:59 of the same day, so a due date stored at midnight becomes the last
			' second of that day.
			If DueDate <> Nothing Then
				DueDate = New DateTime(DueDate.Year, DueDate.Month, DueDate.Day, 23, 59, 59)
			End If
			db.RemoveParameters()
			' One row per vendor reply, each carrying QuoteReplyKey, ContactKey, Email and
			' ContactName.
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, QuoteKey)
			Dim dt As DataTable = db.ExecuteDataTable("sptQuoteReplyGetList")

			Dim quoteProp As New ASObject
			Dim email As EmailV2 = New EmailV2(companyKey, userKey)
			' The project part of every subject is "ProjectNumber-ProjectName" from the quote row.
			Dim quoteSubject As String = u.OverrideNull(dr("ProjectNumber") + "-" + dr("ProjectName"), String.Empty)
			With email
				Dim emailRequestForQuoteSubject As String
				' The subject names the sender by what is known. With both parts it reads "Name
				' (email) has sent you…", with only a name or only an email it uses that part, and
				' with neither it uses the fixed fallback string passed to localizeSubject.
				If RepliesSentTo.length > 0 And RepliesName.Length > 0 Then
					emailRequestForQuoteSubject = RepliesName + " (" + RepliesSentTo + ")" + " has sent you a request for quote"
				ElseIf RepliesSentTo.Length = 0 And RepliesName.Length > 0 Then
					emailRequestForQuoteSubject = RepliesName + " has sent you a request for quote"
				ElseIf RepliesSentTo.Length > 0 And RepliesName.Length = 0 Then
					emailRequestForQuoteSubject = RepliesSentTo + " has sent you a request for quote"
				Else
					emailRequestForQuoteSubject = "|36430|A quote has been requested from you|"
				End If
				' The subject is localized once, before the loop, and reused for every vendor.
				Dim localizedSubject As String = .localizeSubject(emailRequestForQuoteSubject, EmailV2.EmailType.requestForQuote)
				' For each reply, clearAll resets the message and the contact becomes the only
				' recipient. The one quoteProp object is reused, with its reply key, due date and
				' contact key overwritten on each pass. Rows whose Email is null or DBNull are
				' skipped without an error.
				For Each r As Object In dt.Rows
					.clearAll()
					Dim QuoteReplyKey As Int64 = u.OverrideBlank(r("QuoteReplyKey"), 0, "")
					Dim vendorContactKey As Int64 = u.OverrideBlank(r("ContactKey"), 0, "")
					If r("Email") IsNot Nothing And r("Email") IsNot DBNull.Value Then
						.addTo(CStr(r("Email")), u.OverrideNull(r("ContactName"), String.Empty))
						quoteProp("quoteReplyKey") = QuoteReplyKey
						quoteProp("dueDate") = DueDate
						quoteProp("contactKey") = vendorContactKey
						' A message is sent only when processEmailPage returns a value above 0.
						If (.processEmailPage(EmailV2.EmailType.requestForQuote, QuoteKey, quoteProp) > 0) Then
							' The final subject is the localized text, then ": ", then the project
							' part, for example "<localized text>: 1001-Brochure".
							.subject = localizedSubject + ": " + quoteSubject
							.from = userEmail
							.sendMail()
						
						End If
					End If
					email = Nothing
				Next
			End With
			' The quote status changes only after every reply has been processed.
			UpdateStatus(QuoteKey, QuoteStatus.SentPendingReplies)
			Return setResponse()
		End Function

		''' <summary>
		''' Called from the reply side. After userHasPermissionToQuote passes, it sets the reply's
		''' status to quoteReplyStatus. It then updates the notification count, publishes an API
		''' notification, and emails the user named in the reply's SendRepliesTo.
		''' </summary>
		Public Function saveReply(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim QuoteReplyKey As Int64 = CType(u.OverrideBlank(CType(parms, Hashtable)("quoteReplyKey"), ""), Int64)
			Dim QuoteReplyStatus As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteReplyStatus"), 0, "")
			If userHasPermissionToQuote(QuoteReplyKey) = False Then Return setResponseAccessDenied()
			UpdateReplyStatus(QuoteReplyKey, QuoteReplyStatus)

			Dim UserSession As New DBSession
			UserSession.Load("user", userKey)
			Dim smtp As New GALTEVIO.Framework.SMTP(companyKey, userKey)
			Dim docLink As String = "request_for_quote_reply.aspx"
			Dim QuoteKey As Long = CType(u.OverrideBlank(CType(parms, Hashtable)("quoteKey"), ""), Int64)

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", QuoteReplyKey)
			Dim quoteReplyDR As DataRow = db.ExecuteDataRow("sptQuoteReplyGet")
			' SendRepliesTo on the reply row is the single recipient of the notification count
			' update, the API notification and the email. A null value becomes 0.
			Dim quoteSentTo As Long = u.OverrideNull(quoteReplyDR("SendRepliesTo"), 0)

			db.RemoveParameters()
			db.AddParameter("@UserKey", quoteSentTo)
			Dim drUsers As DataRow = db.ExecuteDataRow("sptUserGet")

			u.notificationCountUpdate(companyKey, userKey, Utilities.NotificationType.requestForQuoteStatusChange, QuoteReplyKey, quoteSentTo)
			u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.requestForQuoteStatusChange, QuoteReplyKey, quoteSentTo)
			Dim quoteProp As New ASObject
			Dim email As EmailV2 = New EmailV2(companyKey, userKey)

			With email
				Dim localizedSubject As String = email.localizeSubject("|36431|Response to your request for quote|", EmailV2.EmailType.quoteReplyStatusChange)
				' The project's full name is appended to the subject only when it is not blank, as
				' "<localized text>: <ProjectFullName>".
				If u.OverrideBlank(quoteReplyDR("ProjectFullName"), "") <> "" Then localizedSubject = localizedSubject & ": " & quoteReplyDR("ProjectFullName")
				' The email goes out only when the user row exists and has a non-null Email. The
				' display name is FirstName and LastName joined by a space, with nulls treated as
				' empty.
				If drUsers IsNot Nothing AndAlso drUsers("Email") IsNot Nothing AndAlso drUsers("Email") IsNot DBNull.Value Then
					email.addTo(CStr(drUsers("Email")), u.OverrideNull(drUsers("FirstName"), String.Empty) + " " + u.OverrideNull(drUsers("LastName"), String.Empty))
					quoteProp("quoteReplyKey") = QuoteReplyKey
					' As in sendQuote, the message is sent only when processEmailPage returns
					' above 0.
					If email.processEmailPage(EmailV2.EmailType.quoteReplyStatusChange, QuoteKey, quoteProp) >0 Then	
						email.subject = localizedSubject
						email.from = userEmail
						email.sendMail()
					End If
				End If
				email = Nothing
			End With

			Return setResponse()
		End Function

		''' <summary>
		''' Emails each reply contact that the quote was recalled, then sets the quote back to
		''' NotSent (1), which also raises the realtime notification.
		''' </summary>
		Public Function recallQuote(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim QuoteKey As Int64 = CType(parms, Hashtable)("QuoteKey")

			If checkAccess("tQuote", QuoteKey) = False Then Return setResponseAccessDenied()

			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, QuoteKey)
			Dim dt As DataTable = db.ExecuteDataTable("sptQuoteReplyGetList")
			Dim quoteProp As New ASObject
			Dim email As EmailV2 = New EmailV2(companyKey, userKey)

			With email
				' The recall subject is localized once and used unchanged for every vendor,
				' without any project text.
				Dim localizedSubject As String = .localizeSubject("|36432|The quote has been recalled|", EmailV2.EmailType.quoteRecalled)

				' quoteProp gets the reply key before the email test. Replies without an email
				' address are skipped, and processEmailPage receives an extra False argument here.
				For Each r As Object In dt.Rows
					.clearAll()
					Dim QuoteReplyKey As Int64 = u.OverrideBlank(r("QuoteReplyKey"), 0, "")
					quoteProp("quoteReplyKey") = QuoteReplyKey
					If r("Email") IsNot Nothing And r("Email") IsNot DBNull.Value Then
						.addTo(CStr(r("Email")), u.OverrideNull(r("ContactName"), String.Empty))

						If (.processEmailPage(EmailV2.EmailType.quoteRecalled, QuoteKey, quoteProp, False) > 0) Then
							.subject = localizedSubject
							.from = userEmail
							.sendMail()
						End If
					End If
					email = Nothing
				Next
			End With

			UpdateStatus(QuoteKey, QuoteStatus.NotSent)

			Return setResponse()

		End Function

		''' <summary>
		''' Lists the spec sheet links stored under the entity "Est" for EntityKey. linkSpecSheets,
		''' deleteSpecSheetLink and the copy in CreatePOHeader all store quote links as "Est" plus
		''' the quote key.
		''' </summary>
		Public Function getSpecSheets(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim EntityKey As Int64 = u.OverrideBlank(CType(parms, Hashtable)("EntityKey"), 0, "")
			db.RemoveParameters()
			db.AddParameter("@EntityKey", EntityKey)
			db.AddParameter("@Entity", "Est")
			addTable(db.ExecuteDataTable("sptSpecSheetLinkGetList"), "specs")
			Return setResponse()
		End Function

		''' <summary>
		''' Returns one spec sheet together with its custom fields. FieldSetKey is converted with
		''' CType directly, so the row must hold a non-null FieldSetKey, while a null CustomFieldKey
		''' is passed as 0.
		''' </summary>
		Public Function getSpecSheetDetail(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim SpecSheetKey As Int64 = u.OverrideBlank(CType(parms, Hashtable)("specSheetKey"), 0, "")
			db.RemoveParameters()
			db.AddParameter("@SpecSheetKey", SpecSheetKey)
			Dim dr As DataRow = db.ExecuteDataRow("sptSpecSheetGet")
			Dim cfm As New CFManager
			Dim tempList As New ArrayList
			Dim p As New ASObject
			p = u.getASObjectFromDataRow(dr)
			p("CF") = cfm.loadCF(CType(dr("FieldSetKey"), Long), u.OverrideNull(dr("CustomFieldKey"), 0), False, userKey)
			CType(data, Hashtable)("spec") = p
			Return setResponse()
		End Function

		''' <summary>
		''' Lists spec sheets for whatever entity name and key the client sends. The
		''' "specifications" table is added only when db.Populated reports rows, so an empty result
		''' leaves the key absent.
		''' </summary>
		Public Function getSpecList(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim EntityType As String = u.OverrideBlank(CType(parms, Hashtable)("entity"), "")
			Dim EntityKey As Long = u.OverrideBlank(CType(parms, Hashtable)("entityKey"), 0, "")

			db.RemoveParameters()
			db.AddParameter("@Entity", EntityType)
			db.AddParameter("@EntityKey", EntityKey)
			dt = db.ExecuteDataTable("sptSpecSheetGetList")
			If db.Populated Then
				addTable(dt, "specifications", "")
			End If

			setEndTime()
			Return setResponse()
		End Function

		''' <summary>
		''' The project key is read from a nested object, parms("data")("ProjectKey"), not from
		''' parms directly. The project row is returned only after checkAccess on tProject passes.
		''' </summary>
		Public Function getProjectDefaults(ByVal request As ASObject) As ASObject

			If initRequest(request, True) = False Then Return response

			Dim projectKey As Long = u.OverrideBlank(CType(parms, Hashtable)("data")("ProjectKey"), 0, "")

			If checkAccess("tProject", projectKey) = False Then Return setResponseAccessDenied()

			CType(data, Hashtable)("project") = u.getASObjectFromDataRow(fw.GetProjectRow(projectKey), False)

			Return setResponse()

		End Function

		''' <summary>
		''' Creates a quote header. On success it returns the new "QuoteKey" and saves the header
		''' custom fields against that key.
		''' </summary>
		Public Function insertRequest(ByVal request As ASObject) As ASObject

			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim requestForQuote As ASObject = CType(parms, Hashtable)("requestForQuote")

			Dim projectNumberShow As Integer
			' When the client omits ShowProjectNumber, the company preference RFQShowProjectNumber
			' is used instead, and either source falls back to 1 when blank.
			If IsNothing(CType(requestForQuote, Hashtable)("ShowProjectNumber")) Then
				projectNumberShow = u.OverrideBlank(fw.GetPreference(companyKey, "RFQShowProjectNumber"), 1, "")
			Else
				projectNumberShow = u.OverrideBlank(CType(requestForQuote, Hashtable)("ShowProjectNumber"), 1, "")
			End If

			Dim GLCompanyKey As Long = u.OverrideBlank(CType(requestForQuote, Hashtable)("GLCompanyKey"), 0, "")
			Dim projectKey As Long = u.OverrideBlank(CType(requestForQuote, Hashtable)("ProjectKey"), 0, "")
			' A GL company is taken from the project only when none was given. For example,
			' GLCompanyKey 0 with ProjectKey 12, whose project row has GLCompanyKey 3, stores 3.
			If GLCompanyKey = 0 AndAlso projectKey > 0 Then
				Dim prjDR As DataRow = fw.GetProjectRow(projectKey)
				If prjDR IsNot Nothing Then
					GLCompanyKey = u.OverrideNull(prjDR("GLCompanyKey"), 0)
				End If
			End If

			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			db.AddParameter("@PurchaseOrderTypeKey", u.DBValue(CType(requestForQuote, Hashtable)("PurchaseOrderTypeKey"), 0))
			db.AddParameter("@ProjectKey", u.DBValue(CType(requestForQuote, Hashtable)("ProjectKey"), 0))
			db.AddParameter("@Subject", u.DBValue(CType(requestForQuote, Hashtable)("Subject")))
			db.AddParameter("@QuoteDate", u.DBValue(CType(requestForQuote, Hashtable)("QuoteDate")))
			db.AddParameter("@DueDate", u.DBValue(CType(requestForQuote, Hashtable)("DueDate")))
			db.AddParameter("@Description", u.DBValue(CType(requestForQuote, Hashtable)("Description")))
			db.AddParameter("@ApprovedReplyKey", u.DBValue(CType(requestForQuote, Hashtable)("ApprovedReplyKey")))
			db.AddParameter("@Status", u.DBValue(CType(requestForQuote, Hashtable)("Status")))
			db.AddParameter("@CustomFieldKey", u.DBValue(CType(requestForQuote, Hashtable)("CustomFieldKey")))
			db.AddParameter("@SendRepliesTo", u.DBValue(CType(requestForQuote, Hashtable)("SendRepliesTo")))
			db.AddParameter("@HeaderTextKey", u.DBValue(CType(requestForQuote, Hashtable)("HeaderTextKey")))
			db.AddParameter("@FooterTextKey", u.DBValue(CType(requestForQuote, Hashtable)("FooterTextKey")))
			db.AddParameter("@TaskKey", u.DBValue(CType(requestForQuote, Hashtable)("TaskKey"), 0))
			db.AddParameter("@ItemKey", u.DBValue(CType(requestForQuote, Hashtable)("ItemKey"), 0))
			db.AddParameter("@MultipleQty", u.DBValue(CType(requestForQuote, Hashtable)("MultipleQty")))

			db.AddParameter("@Quote1", u.DBValue(CType(requestForQuote, Hashtable)("Quote1")))
			db.AddParameter("@Quote2", u.DBValue(CType(requestForQuote, Hashtable)("Quote2")))
			db.AddParameter("@Quote3", u.DBValue(CType(requestForQuote, Hashtable)("Quote3")))
			db.AddParameter("@Quote4", u.DBValue(CType(requestForQuote, Hashtable)("Quote4")))
			db.AddParameter("@Quote5", u.DBValue(CType(requestForQuote, Hashtable)("Quote5")))
			db.AddParameter("@Quote6", u.DBValue(CType(requestForQuote, Hashtable)("Quote6")))
			db.AddParameter("@GLCompanyKey", GLCompanyKey)
			db.AddParameter("@CompanyAddressKey", u.DBValue(CType(requestForQuote, Hashtable)("CompanyAddressKey"), 0))
			db.AddParameter("@ShowProjectNumber", u.DBValue(projectNumberShow))
			' @oIdentity is registered as the output that returns the new quote key after
			' sptQuoteInsert.
			db.AddIdentity("@oIdentity")
			db.ExecNonQuery("sptQuoteInsert")

			' Success needs both no errors from the execute and a non-negative return value. A
			' negative return adds error "-100" for "row".
			If db.ErrorCount = 0 Then

				If db.ReturnValue < 0 Then
					appendError("-100", "row")
				Else
					CType(data, Hashtable).Add("QuoteKey", u.OverrideBlank(db.GetParameterValue("@oIdentity"), 0, ""))

					Dim cfm As New CFManager

					' Custom fields are saved as "Quote_Header" only when the client sent a CF
					' object and validate accepts it. A failed validation does not undo the
					' inserted header.
					If Not CType(requestForQuote, Hashtable)("CF") Is Nothing Then
						If cfm.validate(CType(CType(requestForQuote, Hashtable)("CF"), ASObject)) Then

							cfm.save(CType(CType(requestForQuote, Hashtable)("CF"), ASObject), "Quote_Header", u.OverrideBlank(db.GetParameterValue("@oIdentity"), 0, ""), userKey)

						End If
					End If

				End If
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Adds one vendor reply (vendor, contact, status, comments) to a quote. The response
		''' "keyMap" pairs the QuoteReplyKey the client sent with the new key.
		''' </summary>
		Public Function insertQuoteVendor(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteVendor As ASObject = CType(parms, Hashtable)("quoteVendor")

			Dim inserted As Long

			'Shift to new response object
			Dim al As ArrayList = New ArrayList

			db.RemoveParameters()
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, u.DBValue(CType(parms, Hashtable)("QuoteKey")))
			db.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(CType(quoteVendor, Hashtable)("VendorKey")))
			db.AddParameter("@ContactKey", SqlDbType.Int, 16, u.DBValue(CType(quoteVendor, Hashtable)("ContactKey")))
			db.AddParameter("@Status", SqlDbType.SmallInt, 16, u.DBValue(CType(quoteVendor, Hashtable)("Status")))
			db.AddParameter("@SpecialComments", SqlDbType.VarChar, 4000, u.DBValue(CType(quoteVendor, Hashtable)("SpecialComments")))
			db.AddIdentity("@oIdentity")
			db.ExecNonQuery("sptQuoteReplyInsert")

			If db.ErrorCount = 0 Then

				If db.ReturnValue < 0 Then

					' Only a return value of -1 is turned into error "-102". Other negative values
					' add no message.
					If db.ReturnValue = -1 Then
						u.ErrorAdd("-102")
					End If

				Else

					' The new key comes from @oIdentity. When the insert fails, inserted stays 0.
					inserted = db.GetIdentity("@oIdentity")

					CType(data, Hashtable).Add("QuoteReplyKey", u.OverrideBlank(inserted, 0, ""))
				End If
			End If


			' The key map is built even after a failure, so NewKey is then "0". For example, a
			' client key of "-1" with a new key of 57 yields {table: "lines", NewKey: "57",
			' OldKey: "-1"}.
			al.Add(createMapItem(u.OverrideBlank(CType(quoteVendor, Hashtable)("QuoteReplyKey")), inserted))
			CType(response, Hashtable)("keyMap") = al.ToArray()

			Return setResponse()

		End Function

		''' <summary>
		''' Adds one line item to a quote. Its six Quantity/UnitDescription pairs parallel the
		''' header's Quote1–Quote6 fields and the six cost column sets chosen in createPO.
		''' </summary>
		Public Function insertQuoteLineItem(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteLineItem As ASObject = CType(parms, Hashtable)("quoteLineItem")

			Dim inserted As Long
			' EstimateTaskExpenseKey is read from parms itself, not from the line item.
			Dim estimateTaskExpenseKey As Long = u.OverrideBlank(CType(parms, Hashtable)("EstimateTaskExpenseKey"), 0, "")

			'Shift to new response object
			Dim al As ArrayList = New ArrayList

			db.RemoveParameters()
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, u.DBValue(CType(parms, Hashtable)("QuoteKey")))
			db.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("ProjectKey")))
			db.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("TaskKey")))
			db.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("ItemKey")))
			db.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("ClassKey"), 0))
			db.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(CType(quoteLineItem, Hashtable)("ShortDescription")))
			db.AddParameter("@LongDescription", u.DBValue(CType(quoteLineItem, Hashtable)("LongDescription")))
			db.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity")))
			db.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription")))
			db.AddParameter("@Quantity2", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity2")))
			db.AddParameter("@UnitDescription2", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription2")))
			db.AddParameter("@Quantity3", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity3")))
			db.AddParameter("@UnitDescription3", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription3")))
			db.AddParameter("@Quantity4", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity4")))
			db.AddParameter("@UnitDescription4", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription4")))
			db.AddParameter("@Quantity5", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity5")))
			db.AddParameter("@UnitDescription5", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription5")))
			db.AddParameter("@Quantity6", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity6")))
			db.AddParameter("@UnitDescription6", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription6")))
			db.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("CustomFieldKey")))
			db.AddParameter("@OfficeKey", u.DBValue(CType(quoteLineItem, Hashtable)("OfficeKey"), 0))
			db.AddParameter("@DepartmentKey", u.DBValue(CType(quoteLineItem, Hashtable)("DepartmentKey"), 0))
			db.AddIdentity("@oIdentity")
			db.ExecNonQuery("sptQuoteDetailInsert")

			If db.ErrorCount = 0 Then

				If db.ReturnValue < 0 Then

					' A return of -1 maps to error "-105" and -2 to "-106". Other negative values
					' add no message.
					If db.ReturnValue = -1 Then
						u.ErrorAdd("-105")

					ElseIf db.ReturnValue = -2 Then
						u.ErrorAdd("-106")
					End If

				Else

					inserted = db.GetIdentity("@oIdentity")

					CType(data, Hashtable).Add("QuoteDetailKey", u.OverrideBlank(inserted, 0, ""))

					' When an estimated expense key above 0 was sent,
					' sptEstimateTaskExpenseUpdateQuote links that expense to the new line.
					If estimateTaskExpenseKey > 0 Then
						db.RemoveParameters()
						db.AddParameter("@EstimateTaskExpenseKey", SqlDbType.Int, 16, estimateTaskExpenseKey)
						db.AddParameter("@QuoteDetailKey", SqlDbType.Int, 16, inserted)
						db.ExecNonQuery("sptEstimateTaskExpenseUpdateQuote")
					End If

					' Line custom fields are saved as "Quote_Detail" under the new line key, only
					' when present and valid.
					If Not CType(quoteLineItem, Hashtable)("CF") Is Nothing Then
						Dim cfm As New CFManager

						If cfm.validate(CType(CType(quoteLineItem, Hashtable)("CF"), ASObject)) Then

							cfm.save(CType(CType(quoteLineItem, Hashtable)("CF"), ASObject), "Quote_Detail", inserted, userKey)

						End If
					End If
				End If
			End If

			' Same key map as for vendors: the client's QuoteDetailKey paired with the new key, or
			' with 0 after a failure.
			al.Add(createMapItem(u.OverrideBlank(CType(quoteLineItem, Hashtable)("QuoteDetailKey")), inserted))
			CType(response, Hashtable)("keyMap") = al.ToArray()

			Return setResponse()

		End Function

		''' <summary>
		''' Builds one key map entry with both keys as strings. The table label is "lines" for every
		''' caller, including insertQuoteVendor.
		''' </summary>
		Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
			Dim map As New ASObject
			CType(map, Hashtable)("table") = "lines"
			CType(map, Hashtable)("NewKey") = newKey
			CType(map, Hashtable)("OldKey") = oldKey
			Return map
		End Function

		''' <summary>
		''' Builds a purchase order from one vendor reply. When CreatePOHeader returns 0, no lines
		''' are created and PurchaseOrderKey 0 is returned. Otherwise each row from
		''' sptQuoteVendorReplyGet becomes one line, numbered from 1 in i.
		''' </summary>
		Public Function createPO(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_createpo") = False Then Return setResponseAccessDenied()

			Dim requestForQuote As ASObject = CType(parms, Hashtable)("requestForQuote")
			Dim quoteReplyKey As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteReplyKey"), 0, "")
			Dim quoteKey As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteKey"), 0, "")
			' ApprovedQty defaults to 1 and selects which quantity column set is used when the
			' quote has multiple quantities.
			Dim approvedQty As Long = u.OverrideBlank(CType(parms, Hashtable)("ApprovedQty"), 1, "")

			Dim i As Integer = 1
			' MultipleQty comes from the client's requestForQuote object. A value of 0 means the
			' first column set (Quantity, UnitCost, UnitDescription, TotalCost) is used for every
			' row, whatever approvedQty says.
			Dim multiplier As Integer = u.OverrideBlank(requestForQuote("MultipleQty"), 0, "")

			Dim unitCostD As Double
			Dim quantityD As Double
			Dim unitDescS As String = "Each"
			Dim totalCost As Double
			' The client's requestForQuote ClassKey is passed through. CreatePOHeader uses it only
			' when the user session requires classes.
			Dim PurchaseOrderKey As Long = CreatePOHeader(quoteReplyKey, quoteKey, requestForQuote("ClassKey"), approvedQty)
			If PurchaseOrderKey > 0 Then
				db.RemoveParameters()
				db.AddParameter("@QuoteKey", quoteKey)
				db.AddParameter("@QuoteReplyKey", quoteReplyKey)
				Dim dv As DataView = db.ExecuteDataView("sptQuoteVendorReplyGet")
				For Each dr As DataRowView In dv
					If multiplier = 0 Then
						' Quantity and unit cost are read with 4 decimal places and the total with
						' 2.
						quantityD = u.OverrideNull(dr("Quantity"), 0, 4)
						unitCostD = u.OverrideNull(dr("UnitCost"), 0, 4)
						unitDescS = u.OverrideNull(dr("UnitDescription"), "")
						totalCost = u.OverrideNull(dr("TotalCost"), 0, 2)
					Else

						' The Case labels evaluate to 1, 2, 3, 4, 5 and 6, with the enum members
						' supplying only their numbers. approvedQty 3, for example, reads
						' Quantity3, UnitCost3, UnitDescription3 and TotalCost3. A value outside
						' 1–6 matches no case, so the variables keep the previous row's values, or
						' 0 and "Each" on the first row.
						Select Case approvedQty
							Case ReplyStatus.ReplyNotCompleted
								quantityD = u.OverrideNull(dr("Quantity"), 0, 4)
								unitCostD = u.OverrideNull(dr("UnitCost"), 0, 4)
								unitDescS = u.OverrideNull(dr("UnitDescription"), "")
								totalCost = u.OverrideNull(dr("TotalCost"), 0, 2)
							Case ReplyStatus.ReplyNotFinalized
								quantityD = u.OverrideNull(dr("Quantity2"), 0, 4)
								unitCostD = u.OverrideNull(dr("UnitCost2"), 0, 4)
								unitDescS = u.OverrideNull(dr("UnitDescription2"), "")
								totalCost = u.OverrideNull(dr("TotalCost2"), 0, 2)
							Case QuoteStatus.Closed
								quantityD = u.OverrideNull(dr("Quantity3"), 0, 4)
								unitCostD = u.OverrideNull(dr("UnitCost3"), 0, 4)
								unitDescS = u.OverrideNull(dr("UnitDescription3"), "")
								totalCost = u.OverrideNull(dr("TotalCost3"), 0, 2)
							Case 4
								quantityD = u.OverrideNull(dr("Quantity4"), 0, 4)
								unitCostD = u.OverrideNull(dr("UnitCost4"), 0, 4)
								unitDescS = u.OverrideNull(dr("UnitDescription4"), "")
								totalCost = u.OverrideNull(dr("TotalCost4"), 0, 2)
							Case 5
								quantityD = u.OverrideNull(dr("Quantity5"), 0, 4)
								unitCostD = u.OverrideNull(dr("UnitCost5"), 0, 4)
								unitDescS = u.OverrideNull(dr("UnitDescription5"), "")
								totalCost = u.OverrideNull(dr("TotalCost5"), 0, 2)
							Case 6
								quantityD = u.OverrideNull(dr("Quantity6"), 0, 4)
								unitCostD = u.OverrideNull(dr("UnitCost6"), 0, 4)
								unitDescS = u.OverrideNull(dr("UnitDescription6"), "")
								totalCost = u.OverrideNull(dr("TotalCost6"), 0, 2)
						End Select
					End If
					' The PO line receives the key returned by CopyCustomFields rather than the
					' reply row's CustomFieldKey, plus the row's EstimateTaskExpenseKey so
					' CreatePOLine can link the estimated expense.
					CreatePOLine(PurchaseOrderKey, i, u.OverrideNull(dr("ProjectKey"), 0), u.OverrideNull(dr("TaskKey"), 0), u.OverrideNull(dr("ItemKey"), 0), _
						u.OverrideNull(dr("ClassKey"), 0), u.OverrideNull(dr("ShortDescription"), ""), quantityD, unitCostD, _
						unitDescS, totalCost, u.OverrideNull(dr("LongDescription"), ""), CopyCustomFields(u.OverrideNull(dr("CustomFieldKey"), 0)), _
						u.OverrideNull(dr("OfficeKey"), 0), u.OverrideNull(dr("DepartmentKey"), 0), u.OverrideNull(dr("EstimateTaskExpenseKey"), 0))
					i = i + 1
				Next

			End If

			CType(data, Hashtable).Add("PurchaseOrderKey", PurchaseOrderKey)

			Return setResponse()
		End Function

		''' <summary>
		''' Inserts the purchase order header from the reply detail row and returns the new key, or
		''' 0 when the insert returns a negative value. On success it copies the quote's spec sheet
		''' links, records the approved reply and quantity on the quote, and logs an "Inserted"
		''' event.
		''' </summary>
		Private Function CreatePOHeader(ByVal quoteReplyKey As Long, ByVal quoteKey As Long, ByVal classKey As Long, ByVal approvedQty As Long) As Long
			Dim userSession As New DBSession
			userSession.Load("user", userKey)

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, quoteReplyKey)
			' All header values come from this reply detail row, including the vendor, project,
			' task, item, GL company, currency and contact names.
			Dim drQuoteReplyDetail As DataRow = db.ExecuteDataRow("sptQuoteReplyGetDetail")

			Dim sSQL As String
			Dim dExchangeRate As Double = 1

			Dim sCompanyCurrencyID As String = u.OverrideNull(drQuoteReplyDetail("CurrencyID"), "")

			' The text keys start from the reply detail and are replaced by the vendor company's
			' POHeaderStandardTextKey and POFooterStandardTextKey when those are above 0. For
			' example, a detail header of 5 with a vendor header of 9 gives 9, while a vendor
			' value of 0 keeps 5.
			Dim iHeaderTextKey As Long = u.OverrideNull(drQuoteReplyDetail("HeaderTextKey"), 0)
			Dim iFooterTextKey As Long = u.OverrideNull(drQuoteReplyDetail("FooterTextKey"), 0)

			Dim vendorKey As Long = u.OverrideBlank(drQuoteReplyDetail("VendorKey"), 0, "")
			db.RemoveParameters()
			db.AddParameter("@lVendorKey", vendorKey)
			sSQL = "select POHeaderStandardTextKey, POFooterStandardTextKey from tCompany (NOLOCK) where CompanyKey = @lVendorKey"

			Dim drVendorHeaderFooterText As DataRow = db.ExecuteDataRow(CommandType.Text, sSQL)
			If db.Populated Then
				If u.OverrideNull(drVendorHeaderFooterText("POHeaderStandardTextKey"), 0) > 0 Then

					iHeaderTextKey = u.OverrideNull(drVendorHeaderFooterText("POHeaderStandardTextKey"), 0)

				End If
				If u.OverrideNull(drVendorHeaderFooterText("POFooterStandardTextKey"), 0) > 0 Then

					iFooterTextKey = u.OverrideNull(drVendorHeaderFooterText("POFooterStandardTextKey"), 0)

				End If
			End If

			db.RemoveParameters()
			db.AddParameter("@CompanyKey", u.DBValue(companyKey))
			db.AddParameter("@POKind", SqlDbType.SmallInt, 16, 0)
			db.AddParameter("@PurchaseOrderTypeKey", u.DBValue(drQuoteReplyDetail("PurchaseOrderTypeKey")))
			db.AddParameter("@PurchaseOrderNumber", DBNull.Value)
			db.AddParameter("@VendorKey", u.DBValue(drQuoteReplyDetail("VendorKey")))
			db.AddParameter("@ProjectKey", u.DBValue(drQuoteReplyDetail("ProjectKey")))
			db.AddParameter("@TaskKey", u.DBValue(drQuoteReplyDetail("TaskKey")))
			db.AddParameter("@ItemKey", u.DBValue(drQuoteReplyDetail("ItemKey")))
			' ClassKey is sent only when the user session has RequireClasses. Otherwise it is
			' null.
			If userSession.RequireClasses Then
				db.AddParameter("@ClassKey", u.DBValue(classKey, 0))
			Else
				db.AddParameter("@ClassKey", DBNull.Value)
			End If
			db.AddParameter("@Contact", u.DBValue(drQuoteReplyDetail("ContactName")))
			' Both the PO date and the due date are set to today.
			db.AddParameter("@PODate", u.DBValue(Date.Today))
			db.AddParameter("@DueDate", u.DBValue(Date.Today))
			db.AddParameter("@OrderedBy", u.DBValue(drQuoteReplyDetail("FirstName") & " " & drQuoteReplyDetail("LastName")))
			' A reply with no custom fields gives key 0 through CopyCustomFields.
			db.AddParameter("@CustomFieldKey", u.DBValue(CopyCustomFields(u.OverrideBlank(drQuoteReplyDetail("CustomFieldKey"), 0, ""))))
			db.AddParameter("@HeaderTextKey", u.DBValue(iHeaderTextKey, 0))
			db.AddParameter("@FooterTextKey", u.DBValue(iFooterTextKey, 0))
			db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userSession.UserKey)
			db.AddParameter("@CreatedByKey", SqlDbType.Int, 16, userSession.UserKey)
			db.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, DBNull.Value)
			db.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, DBNull.Value)
			db.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, 1)
			db.AddParameter("@BillAt", SqlDbType.SmallInt, 16, 0)
			db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value)
			db.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBNull.Value)
			db.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
			db.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
			db.AddParameter("@FlightInterval", SqlDbType.TinyInt, u.DBValue(""))
			db.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, u.DBValue(""))
			db.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, 0)
			db.AddParameter("@PrintOption", SqlDbType.TinyInt, 16, 1)
			db.AddParameter("@GLCompanyKey", u.DBValue(drQuoteReplyDetail("GLCompanyKey"), 0))
			db.AddParameter("@CompanyAddressKey", u.DBValue(drQuoteReplyDetail("CompanyAddressKey"), 0))
			' The document currency is null with exchange rate 1. @PCurrencyID gets the CurrencyID
			' from the reply detail, and @PExchangeRate gets the fixed 1 held in dExchangeRate.
			db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBNull.Value)
			db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, 1)
			db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(sCompanyCurrencyID))
			db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, dExchangeRate, 24, 7)
			db.AddIdentity("@oIdentity")
			db.ExecNonQuery("sptPurchaseOrderInsert")

			' A return of -1 maps to error "-103" and -3 to "-111". Every negative value returns
			' 0, so createPO adds no lines.
			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					u.ErrorAdd("-103")

				ElseIf db.ReturnValue = -3 Then
					u.ErrorAdd("-111")
				End If
				Return 0
			Else
				Dim PurchaseOrderKey As Long = db.GetIdentity("@oIdentity")


				' Spec sheet links move from "Est" plus the quote key to "PO" plus the new order
				' key. Any exception is swallowed, so the order is kept without its links and the
				' next steps still run.
				Try
					db.RemoveParameters()
					db.AddParameter("@EntityFrom", SqlDbType.VarChar, 50, "Est")
					db.AddParameter("@EntityFromKey", SqlDbType.Int, 16, quoteKey)
					db.AddParameter("@EntityTo", SqlDbType.VarChar, 50, "PO")
					db.AddParameter("@EntityToKey", SqlDbType.Int, 16, PurchaseOrderKey)
					db.ExecNonQuery("sptSpecSheetLinkCopy")
				Catch
					'Do nothing
				End Try

				' A direct update stores the approved reply and quantity on the quote. It runs
				' whether or not the link copy succeeded.
				db.RemoveParameters()
				db.AddParameter("@quoteReplyKey", quoteReplyKey)
				db.AddParameter("@approvedQty", approvedQty)
				db.AddParameter("@quoteKey", quoteKey)
				sSQL = "update tQuote "
				sSQL += " set ApprovedReplyKey = @quoteReplyKey"
				sSQL += " , QuoteApprovedQty = @approvedQty"
				sSQL += " where QuoteKey = @quoteKey"
				db.ExecNonQuery(CommandType.Text, sSQL, True)

				' The event logs details "Created from quote <QuoteNumber>" and takes the project,
				' order number and vendor ID from the stored purchase order row.
				If PurchaseOrderKey > 0 Then
					db.RemoveParameters()
					db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, PurchaseOrderKey)

					Dim dr As DataRow = db.ExecuteDataRow("sptPurchaseOrderGet")

					Dim Details As String = "Created from quote " + u.OverrideNull(drQuoteReplyDetail("QuoteNumber"), "")

					fw.LogEvent(userKey, "Purchase Order", PurchaseOrderKey, "Inserted", _
						u.OverrideBlank(dr("ProjectKey"), 0, ""), Details, u.OverrideBlank(dr("PurchaseOrderNumber")), _
						u.OverrideBlank(dr("VendorID"), ""), 0)
				End If

				Return PurchaseOrderKey

			End If

		End Function

		''' <summary>
		''' Inserts one purchase order line. When a task is set, the line must first pass
		''' ValidTaskPercentComplete. After the insert it links any estimated expense to the new
		''' line and runs sptPurchaseOrderSetSparkApprover.
		''' </summary>
		Protected Sub CreatePOLine(ByVal lPurchaseOrderKey As Long, ByVal lLineNumber As Long, ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal lItemKey As Long, ByVal lClassKey As Long, ByVal sShortDescription As String, ByVal dQuantity As Double, ByVal cUnitCost As Double, ByVal sUnitDescription As String, ByVal cTotalCost As Double, ByVal sLongDescription As String, ByVal lCustomFieldKey As Long, ByVal lOfficeKey As Long, ByVal lDepartmentKey As Long, ByVal lEstimateTaskExpenseKey As Long)


			Dim userSession As New DBSession
			userSession.Load("user", userKey)
			Dim lValidTaskStatus As Long
			Dim sSQL As String = ""
			' A positive result allows the line. A result of -3 adds error "-114", -2 adds "-113",
			' and -1 or any other value, including 0, adds "-112"; the sub then exits without
			' inserting.
			If lTaskKey > 0 Then
				lValidTaskStatus = fw.ValidTaskPercentComplete("tPurchaseOrderDetail", 0, "", lTaskKey, userSession.UserKey, -1)

				If lValidTaskStatus > 0 Then
					'O.K.
				Else
					Select Case lValidTaskStatus
						Case -3
							u.ErrorAdd("-114")
							Exit Sub
						Case -2
							u.ErrorAdd("-113")
							Exit Sub
						Case -1
							u.ErrorAdd("-112")
							Exit Sub
						Case Else
							u.ErrorAdd("-112")
							Exit Sub
					End Select
				End If
			End If

			db.RemoveParameters()
			db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(lPurchaseOrderKey))
			db.AddParameter("@LineNumber", SqlDbType.Int, 16, 0)
			db.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(lProjectKey))
			db.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(lTaskKey))
			db.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(lItemKey))
			db.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(lClassKey))
			db.AddParameter("@ShortDescription", SqlDbType.VarChar, 300, u.DBValue(sShortDescription))
			db.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(dQuantity))
			db.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(cUnitCost))
			db.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(sUnitDescription))
			db.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(cTotalCost))
			' Fixed pricing: UnitRate 0, Billable 1, Markup 0 with precision 9 and scale 3, and
			' BillableCost equal to the total cost. A TotalCost of 250.00 therefore gives a
			' BillableCost of 250.00.
			db.AddParameter("@UnitRate", SqlDbType.Money, 16, 0)
			db.AddParameter("@Billable", SqlDbType.TinyInt, 16, 1)
			db.AddParameter("@Markup", SqlDbType.Decimal, ParameterDirection.Input, 16, 0, 9, 3)
			db.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(cTotalCost))
			db.AddParameter("@LongDescription", u.DBValue(sLongDescription))
			db.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(lCustomFieldKey))
			db.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, DBNull.Value)
			db.AddParameter("@OrderDays", SqlDbType.VarChar, 50, DBNull.Value)
			db.AddParameter("@OrderTime", SqlDbType.VarChar, 50, DBNull.Value)
			db.AddParameter("@OrderLength", SqlDbType.VarChar, 50, DBNull.Value)
			db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0)
			db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0)
			db.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(lOfficeKey))
			db.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(lDepartmentKey))
			db.AddIdentity("@oIdentity")
			db.ExecNonQuery("sptPurchaseOrderDetailQuoteInsert")

			' A return of -1 maps to error "-103" and -3 to "-111". Neither the expense link nor
			' the approver step runs after a failure.
			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					u.ErrorAdd("-103")
				ElseIf db.ReturnValue = -3 Then
					u.ErrorAdd("-111")
				End If
			Else
				' On success the return value itself is taken as the new detail key. The estimated
				' expense gets that key and the order's VendorKey through a join on
				' tPurchaseOrder, and a matching row is added to tEstimateTaskExpenseOrder.
				If lEstimateTaskExpenseKey > 0 Then
					Dim lNewPODKey As Long = db.ReturnValue
					db.RemoveParameters()
					db.AddParameter("@podKey", lNewPODKey)
					db.AddParameter("@lEstimateTaskExpenseKey", lEstimateTaskExpenseKey)
					db.AddParameter("@lPurchaseOrderKey", lPurchaseOrderKey)
					sSQL = "Update tEstimateTaskExpense " & vbNewLine
					sSQL += "set tEstimateTaskExpense.PurchaseOrderDetailKey = @podKey" & vbNewLine
					sSQL += "   ,tEstimateTaskExpense.VendorKey = po.VendorKey " & vbNewLine
					sSQL += " from tPurchaseOrder po (nolock) " & vbNewLine
					sSQL += " Where tEstimateTaskExpense.EstimateTaskExpenseKey = @lEstimateTaskExpenseKey " & vbNewLine
					sSQL += " And po.PurchaseOrderKey = @lPurchaseOrderKey"
					db.ExecNonQuery(CommandType.Text, sSQL, True)
					'Update the order table
					db.RemoveParameters()
					db.AddParameter("@lEstimateTaskExpenseKey", lEstimateTaskExpenseKey)
					db.AddParameter("@podKey", lNewPODKey)
					sSQL = "Insert tEstimateTaskExpenseOrder (EstimateTaskExpenseKey, PurchaseOrderDetailKey) "
					sSQL += " values  (@lEstimateTaskExpenseKey,@podKey) "
					db.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				' check to see if there is a preferred line
				db.RemoveParameters()
				db.AddParameter("@CompanyKey", companyKey)
				db.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
				db.AddParameter("@CurrUserKey", userKey)
				db.ExecNonQuery("sptPurchaseOrderSetSparkApprover")
			End If

		End Sub

		''' <summary>
		''' A key that is not above 0 returns 0 without calling Copy. Otherwise the key returned by
		''' cfm.Copy is passed back.
		''' </summary>
		Private Function CopyCustomFields(ByVal lCustomFieldKey As Long) As Long
			Dim cfm As New CFManager
			If lCustomFieldKey > 0 Then
				Return cfm.Copy(lCustomFieldKey, userKey)
			Else
				Return 0
			End If
		End Function

		''' <summary>
		''' Updates a quote header after the quote_edit right and checkAccess on its QuoteKey pass.
		''' Status is not part of this update; status changes go through UpdateStatus.
		''' </summary>
		Public Function updateRequestForQuote(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim requestForQuote As ASObject = CType(parms, Hashtable)("requestForQuote")

			If checkAccess("tQuote", u.OverrideBlank(CType(requestForQuote, Hashtable)("QuoteKey"), 0, "")) = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@QuoteKey", u.DBValue(CType(requestForQuote, Hashtable)("QuoteKey")))
			db.AddParameter("@PurchaseOrderTypeKey", u.DBValue(CType(requestForQuote, Hashtable)("PurchaseOrderTypeKey")))
			db.AddParameter("@Subject", u.DBValue(CType(requestForQuote, Hashtable)("Subject")))
			db.AddParameter("@QuoteDate", u.DBValue(CType(requestForQuote, Hashtable)("QuoteDate")))
			db.AddParameter("@DueDate", u.DBValue(CType(requestForQuote, Hashtable)("DueDate")))
			db.AddParameter("@Description", u.DBValue(CType(requestForQuote, Hashtable)("Description")))
			db.AddParameter("@ApprovedReplyKey", u.DBValue(CType(requestForQuote, Hashtable)("ApprovedReplyKey")))
			db.AddParameter("@CustomFieldKey", u.DBValue(CType(requestForQuote, Hashtable)("CustomFieldKey")))
			db.AddParameter("@SendRepliesTo", u.DBValue(CType(requestForQuote, Hashtable)("SendRepliesTo")))
			db.AddParameter("@HeaderTextKey", u.DBValue(CType(requestForQuote, Hashtable)("HeaderTextKey")))
			db.AddParameter("@FooterTextKey", u.DBValue(CType(requestForQuote, Hashtable)("FooterTextKey")))
			db.AddParameter("@ProjectKey", u.DBValue(CType(requestForQuote, Hashtable)("ProjectKey"), 0))
			db.AddParameter("@TaskKey", u.DBValue(CType(requestForQuote, Hashtable)("TaskKey"), 0))
			db.AddParameter("@ItemKey", u.DBValue(CType(requestForQuote, Hashtable)("ItemKey"), 0))
			db.AddParameter("@ShowProjectNumber", u.DBValue(CType(requestForQuote, Hashtable)("ShowProjectNumber")))

			db.AddParameter("@MultipleQty", SqlDbType.TinyInt, 16, u.DBValue(CType(requestForQuote, Hashtable)("MultipleQty")))
			db.AddParameter("@Quote1", SqlDbType.VarChar, 100, u.DBValue(CType(requestForQuote, Hashtable)("Quote1")))
			db.AddParameter("@Quote2", SqlDbType.VarChar, 100, u.DBValue(CType(requestForQuote, Hashtable)("Quote2")))
			db.AddParameter("@Quote3", SqlDbType.VarChar, 100, u.DBValue(CType(requestForQuote, Hashtable)("Quote3")))
			db.AddParameter("@Quote4", SqlDbType.VarChar, 100, u.DBValue(CType(requestForQuote, Hashtable)("Quote4")))
			db.AddParameter("@Quote5", SqlDbType.VarChar, 100, u.DBValue(CType(requestForQuote, Hashtable)("Quote5")))
			db.AddParameter("@Quote6", SqlDbType.VarChar, 100, u.DBValue(CType(requestForQuote, Hashtable)("Quote6")))
			db.AddParameter("@GLCompanyKey", u.DBValue(CType(requestForQuote, Hashtable)("GLCompanyKey"), 0))
			db.AddParameter("@CompanyAddressKey", u.DBValue(CType(requestForQuote, Hashtable)("CompanyAddressKey"), 0))
			db.ExecNonQuery("sptQuoteUpdate")

			' Custom fields are validated and saved before the return value is examined, so they
			' are stored whether or not sptQuoteUpdate reported an error.
			Dim cfm As New CFManager

			If Not CType(requestForQuote, Hashtable)("CF") Is Nothing Then
				If cfm.validate(CType(CType(requestForQuote, Hashtable)("CF"), ASObject)) Then

					cfm.save(CType(CType(requestForQuote, Hashtable)("CF"), ASObject), "Quote_Header", CType(u.DBValue(CType(requestForQuote, Hashtable)("QuoteKey")), Long), userKey)

				End If
			End If

			' A return of -1 appends error "-1" and any other negative value appends "-101". Only
			' a non-negative result raises the realtime notification.
			If db.ReturnValue = -1 Then
				appendError("-1", "row")
			ElseIf db.ReturnValue < 0 Then
				appendError("-101", "row")
			Else
				quoteUpdatedRTN(CType(requestForQuote, Hashtable)("QuoteKey"))
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Saves only the header custom fields for the given QuoteKey, after the quote_edit right.
		''' The quote row itself is not touched, and no notification is raised.
		''' </summary>
		Public Function updateRequestForQuoteCF(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim requestForQuote As ASObject = CType(parms, Hashtable)("requestForQuote")

			Dim cfm As New CFManager

			If Not CType(requestForQuote, Hashtable)("CF") Is Nothing Then
				If cfm.validate(CType(CType(requestForQuote, Hashtable)("CF"), ASObject)) Then

					cfm.save(CType(CType(requestForQuote, Hashtable)("CF"), ASObject), "Quote_Header", CType(u.DBValue(CType(requestForQuote, Hashtable)("QuoteKey")), Long), userKey)

				End If
			End If


			Return setResponse()
		End Function

		''' <summary>
		''' Updates a vendor reply's vendor, contact, status and comments. A return of -1 maps to
		''' error "-103", and no realtime notification is raised.
		''' </summary>
		Public Function updateQuoteVendor(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteVendor As ASObject = CType(parms, Hashtable)("quoteVendor")

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, u.DBValue(CType(quoteVendor, Hashtable)("QuoteReplyKey")))
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, u.DBValue(CType(quoteVendor, Hashtable)("QuoteKey")))
			db.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(CType(quoteVendor, Hashtable)("VendorKey")))
			db.AddParameter("@ContactKey", SqlDbType.Int, 16, u.DBValue(CType(quoteVendor, Hashtable)("ContactKey")))
			db.AddParameter("@Status", SqlDbType.SmallInt, 16, u.DBValue(CType(quoteVendor, Hashtable)("Status")))
			db.AddParameter("@SpecialComments", SqlDbType.VarChar, 4000, u.DBValue(CType(quoteVendor, Hashtable)("SpecialComments")))
			db.ExecNonQuery("sptQuoteReplyUpdate")

			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					u.ErrorAdd("-103")
				End If
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Updates one line item. Custom fields are saved and the realtime notification for the
		''' line's QuoteKey is raised only when the update returns a non-negative value; -1 appends
		''' error "-107".
		''' </summary>
		Public Function updateQuoteLineItem(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteLineItem As ASObject = CType(parms, Hashtable)("quoteLineItem")

			db.RemoveParameters()
			db.AddParameter("@QuoteDetailKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("QuoteDetailKey")))
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("QuoteKey")))
			db.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("ProjectKey"), 0))
			db.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("TaskKey"), 0))
			db.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("ItemKey"), 0))
			db.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("ClassKey"), 0))
			db.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(CType(quoteLineItem, Hashtable)("ShortDescription")))
			db.AddParameter("@LongDescription", u.DBValue(CType(quoteLineItem, Hashtable)("LongDescription")))
			db.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity")))
			db.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription")))
			db.AddParameter("@Quantity2", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity2")))
			db.AddParameter("@UnitDescription2", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription2")))
			db.AddParameter("@Quantity3", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity3")))
			db.AddParameter("@UnitDescription3", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription3")))
			db.AddParameter("@Quantity4", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity4")))
			db.AddParameter("@UnitDescription4", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription4")))
			db.AddParameter("@Quantity5", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity5")))
			db.AddParameter("@UnitDescription5", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription5")))
			db.AddParameter("@Quantity6", SqlDbType.Decimal, 16, u.DBValue(CType(quoteLineItem, Hashtable)("Quantity6")))
			db.AddParameter("@UnitDescription6", SqlDbType.VarChar, 30, u.DBValue(CType(quoteLineItem, Hashtable)("UnitDescription6")))
			db.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(CType(quoteLineItem, Hashtable)("CustomFieldKey"), 0))
			db.AddParameter("@OfficeKey", u.DBValue(CType(quoteLineItem, Hashtable)("OfficeKey"), 0))
			db.AddParameter("@DepartmentKey", u.DBValue(CType(quoteLineItem, Hashtable)("DepartmentKey"), 0))
			db.ExecNonQuery("sptQuoteDetailUpdate")

			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					appendError("-107", "row")
				End If
			Else
				If Not CType(quoteLineItem, Hashtable)("CF") Is Nothing Then
					Dim cfm As New CFManager

					If cfm.validate(CType(CType(quoteLineItem, Hashtable)("CF"), ASObject)) Then

						cfm.save(CType(CType(quoteLineItem, Hashtable)("CF"), ASObject), "Quote_Detail", CType(u.DBValue(CType(quoteLineItem, Hashtable)("QuoteDetailKey")), Long), userKey)

					End If
				End If

				quoteUpdatedRTN(CType(quoteLineItem, Hashtable)("QuoteKey"))
			End If

			Return setResponse()

		End Function

		Public Function updateQuoteReplyDetail(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim quoteReplyDetail As ASObject = CType(parms, Hashtable)("quoteReplyDetail")
			If userHasPermissionToQuote(u.DBValue(CType(quoteReplyDetail, Hashtable)("QuoteReplyKey"))) = False Then Return setResponseAccessDenied()


			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", u.DBValue(CType(quoteReplyDetail, Hashtable)("QuoteReplyKey")))
			db.AddParameter("@QuoteDetailKey", u.DBValue(CType(quoteReplyDetail, Hashtable)("QuoteDetailKey")))
			db.AddParameter("@UnitCost", u.DBValue(CType(quoteReplyDetail, Hashtable)("UnitCost")))
			db.AddParameter("@TotalCost", u.DBValue(CType(quoteReplyDetail, Hashtable)("TotalCost")))
			db.AddParameter("@UnitCost2", u.DBValue(CType(quoteReplyDetail, Hashtable)("UnitCost2")))
			db.AddParameter("@TotalCost2", u.DBValue(CType(quoteReplyDetail, Hashtable)("TotalCost2")))
			db.AddParameter("@UnitCost3", u.DBValue(CType(quoteReplyDetail, Hashtable)("UnitCost3")))
			db.AddParameter("@TotalCost3", u.DBValue(CType(quoteReplyDetail, Hashtable)("TotalCost3")))
			db.AddParameter("@UnitCost4", u.DBValue(CType(quoteReplyDetail, Hashtable)("UnitCost4")))
			db.AddParameter("@TotalCost4", u.DBValue(CType(quoteReplyDetail, Hashtable)("TotalCost4")))
			db.AddParameter("@UnitCost5", u.DBValue(CType(quoteReplyDetail, Hashtable)("UnitCost5")))
			db.AddParameter("@TotalCost5", u.DBValue(CType(quoteReplyDetail, Hashtable)("TotalCost5")))
			db.AddParameter("@UnitCost6", u.DBValue(CType(quoteReplyDetail, Hashtable)("UnitCost6")))
			db.AddParameter("@TotalCost6", u.DBValue(CType(quoteReplyDetail, Hashtable)("TotalCost6")))
			db.AddParameter("@Comments", u.DBValue(CType(quoteReplyDetail, Hashtable)("VendorComments")))
			db.ExecNonQuery("sptQuoteReplyDetailUpdate")

			If db.ReturnValue = -1 Then
				appendError("-103", "row")
			End If

			' After every save, whatever the return value, the reply's status is reset to
			' ReplyNotFinalized (2).
			Dim quoteReplyKey As Long = u.DBValue(CType(quoteReplyDetail, Hashtable)("QuoteReplyKey"))
			UpdateReplyStatus(quoteReplyKey, ReplyStatus.ReplyNotFinalized)

			' When the client reports QuoteReplyStatus 3, an event "User Updated Completed Reply"
			' is logged for the reply.
			If u.OverrideNull(CType(quoteReplyDetail, Hashtable)("QuoteReplyStatus"), 0) = 3 Then

				fw.LogEvent(companyKey, userKey, "Quote Reply", CType(CType(quoteReplyDetail, Hashtable)("QuoteReplyKey"), Long), _
						"User Updated Completed Reply", 0, "", "")

			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Pushes the approved quantity of one reply into the estimate through
		''' sptQuoteReplyToEstimate. Missing values are passed as 0.
		''' </summary>
		Public Function updateEstimate(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteReplyKey As Long = u.OverrideNull(CType(parms, Hashtable)("quoteReplyKey"), 0)
			Dim approvedQty As Long = u.OverrideNull(CType(parms, Hashtable)("approvedQty"), 0)

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, u.DBValue(quoteReplyKey))
			db.AddParameter("@ApprovedQty", SqlDbType.Int, 16, u.DBValue(approvedQty))
			db.ExecNonQuery("sptQuoteReplyToEstimate")

			Return setResponse()

		End Function

		''' <summary>
		''' Runs the same sptQuoteUpdateStatus call as UpdateStatus but raises no realtime
		''' notification.
		''' </summary>
		Private Sub updateEstimate(ByVal quoteKey As Int64, ByVal NewStatus As Long)
			db.RemoveParameters()
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
			db.AddParameter("@NewStatus", SqlDbType.Int, 16, NewStatus)
			db.ExecNonQuery("sptQuoteUpdateStatus")
		End Sub

		''' <summary>
		''' Every status change made in this class goes through here, so each one is followed by a
		''' quoteUpdated notification for the quote.
		''' </summary>
		Private Sub UpdateStatus(ByVal quoteKey As Int64, ByVal NewStatus As Long)
			db.RemoveParameters()
			db.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
			db.AddParameter("@NewStatus", SqlDbType.Int, 16, NewStatus)
			db.ExecNonQuery("sptQuoteUpdateStatus")
			quoteUpdatedRTN(quoteKey)
		End Sub

		''' <summary>
		''' Changes a reply's status for users with the quote_edit right.
		''' </summary>
		Public Function updateQuoteReplyStatus(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()
			Dim QuoteReplyKey As Int64 = CType(u.OverrideBlank(CType(parms, Hashtable)("quoteReplyKey"), ""), Int64)
			Dim QuoteReplyStatus As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteReplyStatus"), 0, "")
			UpdateReplyStatus(QuoteReplyKey, QuoteReplyStatus)
			Return setResponse()
		End Function

		''' <summary>
		''' Changes a reply's status through sptQuoteReplyChangeStatus without any notification.
		''' Both saveReply and updateQuoteReplyDetail rely on it.
		''' </summary>
		Private Sub UpdateReplyStatus(ByVal quoteReplyKey As Long, ByVal quoteReplyStatus As Long)
			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", quoteReplyKey)
			db.AddParameter("@NewStatus", quoteReplyStatus)
			db.ExecNonQuery("sptQuoteReplyChangeStatus")
		End Sub

		''' <summary>
		''' Sets any status number the client sends, after checkAccess on the quote. UpdateStatus
		''' then raises the realtime notification.
		''' </summary>
		Public Function updateQuoteStatus(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim quoteKey As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteKey"), 0, "")
			If checkAccess("tQuote", quoteKey) = False Then Return setResponseAccessDenied()
			Dim newQuoteStatus As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteStatus"), 0, "")
			UpdateStatus(quoteKey, newQuoteStatus)
			Return setResponse()
		End Function

		''' <summary>
		''' The quote_edit right grants access at once. Otherwise the reply detail row must exist
		''' and its ContactKey must equal userKey; for example, userKey 42 with ContactKey 42
		''' passes. The parameter name is given without "@".
		''' </summary>
		Private Function userHasPermissionToQuote(ByVal quoteReplyKey As Object) As Boolean
			'Either you are the one who create the quote, or you have the right permission. Otherwise deny it
			If hasRight("quote_edit") = True Then Return True

			db.RemoveParameters()
			db.AddParameter("QuoteReplyKey", quoteReplyKey)
			Dim dr As DataRow = db.ExecuteDataRow("sptQuoteReplyGetDetail")
			If db.Populated = False Then Return False
			If dr("ContactKey") = userKey Then
				Return True
			Else
				Return False
			End If

		End Function

		''' <summary>
		''' Links spec sheets to a quote under the entity "Est". selectedKeys is a pipe-separated
		''' list, so "12|15" gives two keys and runs a delete-then-insert pair for each.
		''' </summary>
		Public Function linkSpecSheets(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			Dim selectedKeys As String = u.OverrideBlank(CType(parms, Hashtable)("selectedKeys"), "")
			Dim quoteKey As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteKey"), 0, "")
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()
			If checkAccess("tQuote", quoteKey) = False Then Return setResponseAccessDenied()
			' Split with -1 keeps every part, and the loop runs from LBound to UBound over them.
			Dim splitKeys As String() = Split(selectedKeys, "|", -1)
			Dim i As Object
			Dim spKey As Long
			For i = LBound(splitKeys) To UBound(splitKeys)
				spKey = u.OverrideBlank(splitKeys(i), 0, "")
				' Keys that are not above 0 are skipped.
				If spKey > 0 Then

					' The link is deleted before it is inserted, so relinking a sheet that is
					' already linked leaves one link rather than two.
					db.RemoveParameters()
					db.AddParameter("@Entity", "Est")
					db.AddParameter("@EntityKey", quoteKey)
					db.AddParameter("@SpecSheetKey", spKey)
					db.ExecNonQuery("sptSpecSheetLinkDelete")

					db.RemoveParameters()
					db.AddParameter("@SpecSheetKey", SqlDbType.Int, spKey)
					db.AddParameter("@Entity", "Est")
					db.AddParameter("@EntityKey", quoteKey)
					db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
					db.AddIdentity("@oIdentity")
					db.ExecNonQuery("sptSpecSheetLinkInsert")

				End If
			Next

			Return setResponse()
		End Function

		''' <summary>
		''' Deletes a quote after the quote_edit right and checkAccess pass. On success it removes
		''' the quote's attachments and each reply's attachments, then raises the notification with
		''' isDeleted True.
		''' </summary>
		Public Function deleteRequest(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteKey As Long = CType(parms, Hashtable)("QuoteKey")

			If checkAccess("tQuote", quoteKey) = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@QuoteKey", u.DBValue(quoteKey))
			' The reply list is captured before sptQuoteDelete runs and used afterwards to find
			' each reply's attachments.
			Dim dv As DataView = db.ExecuteDataView("sptQuoteReplyGetList")

			db.RemoveParameters()
			db.AddParameter("@QuoteKey", u.DBValue(quoteKey))
			db.ExecNonQuery("sptQuoteDelete")

			If db.ErrorCount = 0 Then
				' A negative return appends error "-109" and leaves the attachments and the
				' notification untouched.
				If db.ReturnValue < 0 Then
					appendError("-109", "row")
				Else
					fw.DeleteAttachments("Quotes", quoteKey, companyKey, userKey)
					For Each dr As DataRowView In dv
						fw.DeleteAttachments("QuoteReply", u.OverrideNull(dr("QuoteReplyKey"), 0), companyKey, userKey)
					Next
					quoteUpdatedRTN(quoteKey, True)
				End If
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Deletes one vendor reply. The reply is first resolved to its quote for checkAccess, and
		''' an unknown reply key is denied.
		''' </summary>
		Public Function deleteQuoteVendor(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteReplyKey As Long = CType(parms, Hashtable)("QuoteReplyKey")

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", quoteReplyKey)
			Dim replyDR As DataRow = db.ExecuteDataRow("sptQuoteReplyGet")
			If replyDR Is Nothing OrElse checkAccess("tQuote", u.OverrideNull(replyDR("QuoteKey"), 0)) = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, quoteReplyKey)
			db.ExecNonQuery("sptQuoteReplyDelete")

			If db.ErrorCount = 0 Then
				If db.ReturnValue < 0 Then
					' Only a return of -1 is turned into error "-104".
					If db.ReturnValue = -1 Then
						u.ErrorAdd("-104")
					End If
				End If
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Deletes one line item after the quote_edit right. Its quote key is looked up before the
		''' delete so the notification can still name the quote afterwards.
		''' </summary>
		Public Function deleteQuoteLineItem(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()

			Dim quoteDetailKey As Long = CType(parms, Hashtable)("QuoteDetailKey")

			db.RemoveParameters()
			db.AddParameter("@QuoteDetailKey", quoteDetailKey)
			Dim detailDR As DataRow = db.ExecuteDataRow("sptQuoteDetailGet")
			Dim quoteKey As Long = 0
			If detailDR IsNot Nothing Then quoteKey = u.OverrideNull(detailDR("QuoteKey"), 0)

			db.RemoveParameters()
			db.AddParameter("@QuoteDetailKey", SqlDbType.Int, 16, quoteDetailKey)
			db.ExecNonQuery("sptQuoteDetailDelete")

			If db.ErrorCount = 0 Then
				If db.ReturnValue < 0 Then
					' A return of -1 maps to error "-108".
					If db.ReturnValue = -1 Then
						u.ErrorAdd("-108")
					End If
				Else
					' After a successful delete, sptEstimateTaskExpenseUpdateQuote is called with
					' EstimateTaskExpenseKey 0 and this detail key.
					db.RemoveParameters()
					db.AddParameter("@EstimateTaskExpenseKey", SqlDbType.Int, 16, 0)
					db.AddParameter("@QuoteDetailKey", SqlDbType.Int, 16, quoteDetailKey)
					db.ExecNonQuery("sptEstimateTaskExpenseUpdateQuote")
				End If
			End If

			' The notification is raised whenever a quote key was found, whether or not the delete
			' succeeded.
			If quoteKey > 0 Then quoteUpdatedRTN(quoteKey)

			Return setResponse()

		End Function

		''' <summary>
		''' Removes one spec sheet link stored as "Est" plus the quote key, after the quote_edit
		''' right and checkAccess on the quote pass.
		''' </summary>
		Public Function deleteSpecSheetLink(ByVal request As ASObject) As ASObject
			If initRequest(request, True) = False Then Return response

			Dim quoteKey As Long = u.OverrideBlank(CType(parms, Hashtable)("quoteKey"), 0, "")
			Dim SpecSheetKey As Long = u.OverrideBlank(CType(parms, Hashtable)("specSheetKey"), 0, "")
			If hasRight("quote_edit") = False Then Return setResponseAccessDenied()
			If checkAccess("tQuote", quoteKey) = False Then Return setResponseAccessDenied()

			db.RemoveParameters()
			db.AddParameter("@Entity", "Est")
			db.AddParameter("@EntityKey", quoteKey)
			db.AddParameter("@SpecSheetKey", SpecSheetKey)
			db.ExecNonQuery("sptSpecSheetLinkDelete")

			Return setResponse()

		End Function

	End Class

End Namespace
