/*
 * Builds requests for several card gateways from one shared set of field tables and turns each
 * reply into parsed response fields. The request methods broadly follow one path: check the
 * transaction type and required values, add form fields or write XML elements from
 * GetFieldName/GetFieldValue and the level 2 and level 3 data, set the URL or request body, send
 * with ExecuteOrSend or ExecuteRequest, then hand the reply to a parser such as OnFieldParsed,
 * AddNameValue or ParseXmlFields. The inline case comments read transaction type 0 and 1 as
 * authorizations, 2 as capture, 3 as refund, 4 as credit, 5 as void, 6 as force and 7 as a token
 * operation. Several methods clear card, address, amount or id values before adding fields, so
 * those values stay cleared on the component after the call. OperationNames is a shared table
 * whose items supply element names, URL tails and mode checks; BuildSagePayRequest rewrites two of
 * its items and restores them at its end.
 */
using System;
using System.Text;
using System.Collections;
using System.Security.Cryptography;

namespace PaymentGateway {
	internal partial class CreditCardGateway : GatewayFieldConfigurator {

		/// <summary>
		/// Writes an XML request whose body element is named by OperationNames for the current
		/// type, sends it with ExecuteRequest, then reads the AVS zip result from the reply tree
		/// built by AddPathSegment.
		/// </summary>
		protected internal int BuildSignonRequest() {
			int result = 0;
			ValueList dateParts;
			TextBuffer timestamp;
			TextBuffer request;

			// The transaction id is checked before anything is built, so a missing id fails
			// without sending a request.
			if (LengthOf(GetTransactionId()) == 0) {
				throw new CodedException(593, "The TransactionId property is required for this gateway.");
			}

			dateParts = new ValueList();
			timestamp = new TextBuffer();
			// WriteFixedFields fills dateParts with six parts; items 0 to 2 are joined with '-'
			// and items 3 to 5 with ':' to form the ClientDateTime text.
			WriteFixedFields(dateParts, true, true);
			timestamp.Append(dateParts.GetItemText(0)); timestamp.Append("-"); timestamp.Append(dateParts.GetItemText(1)); timestamp.Append("-"); timestamp.Append(dateParts.GetItemText(2));
			timestamp.Append("'T'");
			timestamp.Append(dateParts.GetItemText(3)); timestamp.Append(":"); timestamp.Append(dateParts.GetItemText(4)); timestamp.Append(":"); timestamp.Append(dateParts.GetItemText(5));

			request = new TextBuffer();

			request.Append("<?xml version=\"1.0\"?>\r\n");
			request.Append("<?qbmsxml version=\"4.5\"?>\r\n");
			request.Append("");
			request.Append("<SignonMsgsRq>\r\n<SignonDesktopRq>\r\n");
			Encoder.WriteElement(request, "ClientDateTime", timestamp.GetText());
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			request.Append("");

			//body
			request.Append("<");
			// The opening and closing tags of the body both come from OperationNames at the same
			// type index, so a type with no entry in that table gives mismatched or empty element
			// names.
			request.Append(OperationNames.GetItemText(GetTransactionType()));
			request.Append(">");
			Encoder.WriteElement(request, GetFieldName(38), GetFieldValue(38));
			// Each case writes a different subset of field indexes; the order of WriteElement
			// calls fixes the element order in the XML.
			switch (GetTransactionType()) {
				case 5: // VOID
					Encoder.WriteElement(request, GetFieldName(42), GetFieldValue(42));
					Encoder.WriteElement(request, GetFieldName(40), GetFieldValue(40));
					Encoder.WriteElement(request, GetFieldName(39), GetFieldValue(39));
					break;
				case 2: // CAPTURE
					Encoder.WriteElement(request, GetFieldName(42), GetFieldValue(42));
					Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36));
					Encoder.WriteElement(request, GetFieldName(39), GetFieldValue(39));
					break;
				case 3: // REFUND
					Encoder.WriteElement(request, GetFieldName(42), GetFieldValue(42));
					Encoder.WriteElement(request, GetFieldName(40), GetFieldValue(40));
					Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36));
					// ReadXml loads the level 2 aggregate into level2Data so
					// GetLevel2FieldName/Value(1) return values for this request.
					level2Data.ReadXml(GetLevel2Aggregate());
					Encoder.WriteElement(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					Encoder.WriteElement(request, GetFieldName(39), GetFieldValue(39));
					break;

				// Types 0, 1 and 4 share one block; type 4 skips fields 16, 18, 19, 20 and 5,
				// which the two checks on GetTransactionType() != 4 below enforce.
				case 0 : case 1 : case 4 : // AUTHONLY | AUTHCAPTURE| CREDIT
					Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
					Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
					Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
					// A retail keyed card writes IsCardPresent and any non-retail request writes
					// IsECommerce; a retail swiped card writes neither flag.
					if (isRetail && CardData.IsKeyed()) {
						Encoder.WriteElement(request, "IsCardPresent", BuildLevel2Flag(true));
					} else if ( ! isRetail ) {
						Encoder.WriteElement(request, "IsECommerce", BuildLevel2Flag(true));
					}
					Encoder.WriteElement(request, GetFieldName(9), GetFieldValue(9));
					Encoder.WriteElement(request, GetFieldName(10), GetFieldValue(10));
					Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36));
					Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7));
					if (GetTransactionType() != 4) {
						Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
						Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
						Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
						Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
					}
					level2Data.ReadXml(GetLevel2Aggregate());
					Encoder.WriteElement(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					if (GetTransactionType() != 4) Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
					Encoder.WriteElement(request, GetFieldName(39), GetFieldValue(39));
					break;
				case 6: // FORCECAPTURE
					// Force requires an auth code, checked here inside the case so other types
					// never need one.
					if (LengthOf(GetAuthCode()) == 0) {
						throw new CodedException(593, "Force transactions require an AuthCode.");
					}
					Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
					Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
					Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
					Encoder.WriteElement(request, "IsECommerce", BuildLevel2Flag(true));
					Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36));
					Encoder.WriteElement(request, GetFieldName(41), GetFieldValue(41));
					Encoder.WriteElement(request, GetFieldName(39), GetFieldValue(39));
					level2Data.ReadXml(GetLevel2Aggregate());
					Encoder.WriteElement(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					break;

				// Any type outside 0 to 6, including 7, is rejected with code 511 before anything
				// is sent.
				default:
					throw new CodedException(511, "Invalid transaction type for this Gateway. Please see help file.");
			}
			request.Append("</");
			request.Append(OperationNames.GetItemText(GetTransactionType()));
			request.Append(">");
			request.Append("");

			SetRequestContentType("application/x-qbmsxml");
			SetRequestBody(request.GetText());
			ExecuteRequest();

			// AddPathSegment turns the reply into the path tree that GetProperty reads below.
			AddPathSegment(response.GetData());
			// When an AVS result already holds text, a comma separates it from the zip result
			// appended next, for example "Y" becomes "Y,N".
			if ( LengthOf(response.GetAvsResult()) > 0 ) {
				response.AvsResult.Append(",");
			}
			// A missing AVSZip node throws CodedException, which is swallowed so the request still
			// returns with the AVS text left as it was.
			try {
				response.AvsResult.Append(GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/AVSZip"));
			} catch (CodedException) {
			}

			return result;
		}

		/// <summary>
		/// Builds a form post whose target URL is derived from the base value returned by
		/// GetCardIssueNumber and the transaction type, sends it, parses the name=value reply and
		/// stores any returned token.
		/// </summary>
		protected internal int BuildSagePayRequest() {
			int result = 0;
			TextBuffer url, work;

			// Token modes need a protocol value whose leading character matches "3"; the same
			// check below decides whether the token form fields are added at all.
			if (sagePayTokenMode != 0 && CompareOrdinal(base.FindExtraFieldValue("VPSProtocol"), "3", 1) != 0) {
				throw new CodedException(593, "'VPSProtocol' must be set to version '3.00' or higher.");
			}

			// Each type has its own prerequisites: capture needs a SecurityKey extra field, refund
			// needs the auth code and related extra fields, credit drops the transaction id and
			// void drops the amount.
			if (GetTransactionType() == 2) {
				if (ExtraFieldNames.IndexOfItem("SecurityKey") < 0) throw new CodedException(511, "'SecurityKey' SpecialField must be set.");
			} else if (GetTransactionType() == 3) { // REFUND
				if (LengthOf(GetAuthCode()) == 0) throw new CodedException(511, "You must set an ApprovalCode for SagePay Refund transactions.");
				// The auth code and original id are copied into Related* form fields first,
				// because the following line clears them so that AddRequestFields does not send
				// them under their usual names.
				AddFormField("RelatedTXAuthNo", GetAuthCode());
				AddFormField("RelatedVPSTxID", GetOriginalTransactionId());
				if (ExtraFieldNames.IndexOfItem("RelatedSecurityKey") == -1) throw new CodedException(511, "'RelatedSecurityKey' SpecialField must be set.");
				if (ExtraFieldNames.IndexOfItem("RelatedVendorTXCode") == -1) throw new CodedException(511, "'RelatedVendorTXCode' SpecialField must be set. (InvoiceNumber)");
				SetAuthCode(""); SetTransactionId(""); SetOriginalTransactionId("");
			} else if ( GetTransactionType() ==  4 ) {
				SetTransactionId("");
			} else if ( GetTransactionType() ==  5 ) {
				SetTransactionAmount("");
				// With the abort option set, item 5 of OperationNames becomes ABORT for this call;
				// it is reset to VOID near the end of the method.
				if ( GetSagePayUseAbort() ) {
					OperationNames.SetItem(5, "ABORT");
				}
			}

			// Token mode 1 or 2 switches the transaction type to 7 and renames item 7, so the URL
			// switch below picks the token page; otherwise a first auth without a token may ask
			// for one with CreateToken.
			if (CompareOrdinal(base.FindExtraFieldValue("VPSProtocol"), "3", 1) == 0) { // 3.00 Token Fields
				if ( sagePayTokenMode == 1 ) {
					OperationNames.SetItem(7, "TOKEN");
					SetTransactionType(7);
				} else if ( sagePayTokenMode == 2 ) {
					OperationNames.SetItem(7, "REMOVETOKEN");
					SetTransactionType(7);
				} else if ( LengthOf(GetSagePayToken()) == 0 && (GetTransactionType() == 0 || GetTransactionType() == 1) ) {
					AddFormField("CreateToken", GetSagePayRequestToken()? "1":"0");
				}
				AddFormField("StoreToken", GetSagePayStoreToken()? "1":"0");
				// When a stored token is used, the CVV is copied into a form field before
				// CardData.Clear() wipes the card, so only the token and CVV represent the card.
				if ( LengthOf(GetSagePayToken()) > 0 ) {
					if ( LengthOf(CardData.GetCvvData()) > 0 ) {
						AddFormField(GetFieldName(5), CardData.GetCvvData());
					}
					CardData.Clear();
					AddFormField("Token", GetSagePayToken());
				}
			}

			// Request fields are added only after the type and cleared values above are settled,
			// so they reflect those changes.
			AddRequestFields(false);

			work = new TextBuffer();
			url = new TextBuffer();
			// The base URL comes from GetCardIssueNumber; a trailing '/' is removed so each
			// appended path supplies its own leading separator, for example "base/" with type 2
			// becomes "base/gateway/service/release.vsp".
			url.Set(GetCardIssueNumber());
			if (url.EndsWith("/")) url.Truncate(url.GetLength() - 1);
			work.Set(GetCardIssueNumber());
			// A lower-cased copy is used only for matching, so the URL keeps its original case.
			work.ToLowerCase();
			// A base ending in "simulator" gets simulator pages; types 4 and 6 throw here, and
			// type 7 appends nothing.
			if (work.EndsWith("simulator")) {
				switch (GetTransactionType()) {
					case 0: // Authonly
					case 1: // Authcapture
						url.Append("/VSPDirectGateway.asp");
						break;
					case 2: // Settle 
						url.Append("/VSPServerGateway.asp?service=VendorReleaseTx");
						break;
					case 5: // Void or Abort
						url.Append("/VSPServerGateway.asp?service=");
						if ( GetSagePayUseAbort() ) {
							url.Append("VendorAbortTx");
						} else {
							url.Append("VendorVoidTx");
						}
						break;
					case 3: // Refund
						// Type 3 is sent as a repeat instead of a refund when item 3 of
						// OperationNames reads REPEAT.
						if (CompareOrdinal(OperationNames.GetItemText(3), "REPEAT") == 0) {
							url.Append("/VSPServerGateway.asp?service=VendorRepeatTx");
						} else {
							url.Append("/VSPServerGateway.asp?service=VendorRefundTx");
						}
						break;
					case 4: // Refund(with bankdetails)
					case 6: // ForcePayment
						throw new CodedException(593, "TransactionType not supported in Simulator.");
				}
			} else {
				// A base that merely contains "simulator" or "direct3dcallback.vsp" past its first
				// character is used unchanged, with no page appended.
				if (work.IndexOf("simulator") > 0) {
				} else if (work.IndexOf("direct3dcallback.vsp") > 0) {
				} else {
					url.Append("/gateway/service/");
					switch (GetTransactionType()) {
						case 0: // Authonly
						case 1: // Authcapture
							url.Append("vspdirect-register.vsp");
							break;
						case 2: // Settle 
							url.Append("release.vsp");
							break;
						case 5: // Void or Abort
							if ( GetSagePayUseAbort() ) {
								url.Append("abort.vsp");
							} else {
								url.Append("void.vsp");
							}
							break;
						case 4: // Refund(with bankdetails)
							url.Append("directrefund.vsp");
							break;
						case 3:
							if (CompareOrdinal(OperationNames.GetItemText(3), "REPEAT") == 0) {
								url.Append("repeat.vsp");
							} else {
								url.Append("refund.vsp");
							}
							break;
						case 6: // ForcePayment
							url.Append("manualpayment.vsp");
							break;
						case 7: // Token Transaction
							// Type 7 is reached only through the token modes set above; any other
							// mode appends nothing after the service path.
							if ( sagePayTokenMode == 1 ) { // CreateToken
								url.Append("directtoken.vsp");
							} else if ( sagePayTokenMode == 2 ) { // RemoveToken
								url.Append("removetoken.vsp");
							}
							break;
					}
				}
			}
			base.SetGatewayUrl(url.GetText());

			// The same GetCardIssueNumber value used as the URL is also sent as the IssueNumber
			// form field whenever it is non-empty.
			if (LengthOf(GetCardIssueNumber()) > 0) {
				AddFormField("IssueNumber", GetCardIssueNumber());
			}
			// Start month and year are concatenated with no separator, for example "04" and "21"
			// give "0421"; either one alone is still sent.
			if (LengthOf(GetCardStartMonth()) > 0 || LengthOf(GetCardStartYear()) > 0) {
				work.Clear();
				work.Set(GetCardStartMonth());
				work.Append(GetCardStartYear());
				AddFormField("StartDate", work.GetText());
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());
			// The Token value from the parsed reply is stored, replacing any token set before the
			// call.
			SetSagePayToken(GetProperty("Token"));

			sagePayToken.Trim();
			response.WriteFields();

			// Restores the shared OperationNames items changed above so later requests see VOID
			// and NULL again.
			OperationNames.SetItem(5, "VOID");
			OperationNames.SetItem(7, "NULL");

			return result;
		}

		/// <summary>
		/// Sends the request fields, then cuts fixed-position fields out of the raw reply using
		/// ResponseFieldMap entries of the form "start,length" or "start,FS".
		/// </summary>
		protected internal int ParseFieldResponse() {
			int result = 0;

			AddRequestFields(false);
			AddLevel2Fields(false);
			ExecuteOrSend();

			// An empty reply and one shorter than 57 characters are reported with different codes,
			// 513 and 512.
			if ( LengthOf(response.GetData()) == 0 ) {
				throw new CodedException(513, "No response received from server.");
			}
			if (LengthOf(response.GetData()) < 57) {
				throw new CodedException(512, "Server response truncated.");
			}

			for (int i = 0; i < ResponseFieldMap.GetCount(); i++) {
				// Map entries equal to "NULL" are skipped, so their slot index never reaches
				// OnFieldParsed.
				if (CompareOrdinal(ResponseFieldMap.GetItemText(i), "NULL") != 0) {
					TextBuffer field = new TextBuffer();
					field.Set(response.GetData());
					StringTokenizer tokenizer = new StringTokenizer();
					tokenizer.SetSource(ResponseFieldMap.GetItemText(i), ",");
					TextBuffer token = new TextBuffer();
					int start = 0;
					int end = 0;
					token.Set(tokenizer.NextToken());
					start = token.ToInt();
					token.Set(tokenizer.NextToken());
					// With "FS" the end is the first 0x1C character searched from the beginning of
					// the whole reply, or the reply length if there is none; otherwise the end is
					// start plus length, for example "10,5" gives the slice 10 to 15.
					if (token.EqualsText("FS")) {
						end = field.IndexOf('\x001C');
						if (end == -1) end = field.GetLength();
					} else end = start + token.ToInt();
					field.Slice(start, end);
					// The map index i is the field slot passed to OnFieldParsed, so map order
					// defines which response property each slice fills.
					OnFieldParsed(i, field.GetText());
				}
			}

			this.SetApprovedFlag();
			return result;
		}

		/// <summary>
		/// Sends the request fields and splits the reply on commas through AddCharField.
		/// </summary>
		protected internal int ParseCommaResponse() {
			int result = 0;
			AddRequestFields(false);
			ExecuteOrSend();
			AddCharField(response.GetData(), ',', true);
			return result;
		}

		/// <summary>
		/// Builds a form post, then reads a two-line reply of quoted values: a header line and a
		/// value line, matched by position.
		/// </summary>
		protected internal int BuildSkipJackRequest() {
			int result = 0;
			TextBuffer buffer;
			FieldBag bag;
			TextBuffer header, values;
			int lineBreak;
			ValueList headerFields, valueFields;
			TextBuffer status;
			int j, m;

			// Refund and void both change an existing transaction's status and require TerminalID,
			// which is also sent as szDeveloperSerialNumber below.
			if ( (GetTransactionType() == 3 || GetTransactionType() == 5) && LengthOf(GetTerminalId()) == 0 ) {
				throw new CodedException(593, "SkipJack gateway requires TerminalID to be specified when performing a Refund or Void.");
			}

			buffer = new TextBuffer();
			buffer.Set(GetCardIssueNumber());
			buffer.ToLowerCase();
			// Only a base URL ending in "evolvcc.dll" (any case) gets a query suffix: type 0 adds
			// AuthorizeAPI, types 3 and 5 the status-change request; other types use the base as
			// given.
			if (buffer.EndsWith("evolvcc.dll")) {
				buffer.Set(GetCardIssueNumber());
				if (GetTransactionType() == 0) buffer.Append("?AuthorizeAPI");
				else if (GetTransactionType() == 5 || GetTransactionType() == 3) buffer.Append("?SJAPI_TransactionChangeStatusRequest");
			}
			
			base.SetGatewayUrl(buffer.GetText());

			// Refund clears the card and void clears the amount before AddRequestFields runs, so
			// those values are not taken into the request fields.
			if (GetTransactionType() == 3) {// REFUND
				CardData.Clear();
			} else if (GetTransactionType() == 5) {
				SetTransactionAmount("");
			}

			AddRequestFields(false);
			// Retail swiped cards send the raw track text with one leading '%' removed.
			if (isRetail && !CardData.IsKeyed()) {
				buffer.Clear(); buffer.Set(CardData.GetMagneticStripe());
				if (buffer.StartsWith("%")) buffer.RemoveStart(1);
				AddFormField("Trackdata", buffer.GetText());
			}
			if (LengthOf(GetTerminalId()) > 0) {
				AddFormField("szDeveloperSerialNumber", GetTerminalId());
			}
			// Void and refund send field 0 as the serial number plus a desired status; refund also
			// sends the amount.
			if (GetTransactionType() == 5 || GetTransactionType() == 3) {
				AddFormField("szSerialNumber", GetFieldValue(0));
				if (GetTransactionType() == 5) {
					AddFormField("szDesiredStatus", "DELETE");
				} else if (GetTransactionType() == 3) {
					AddFormField("szDesiredStatus", "CREDIT");
					AddFormField("szAmount", GetTransactionAmount());
				}
			} else {
				// Unless the caller supplied an orderstring extra field, a single total line is
				// built, for example amount 12.50 gives "TOTAL~Total~12.50~1~N~||".
				if (ExtraFieldNames.IndexOfItem("orderstring") < 0) {
					buffer.Clear();
					buffer.Set("TOTAL~Total~"); buffer.Append(GetTransactionAmount()); buffer.Append("~1~N~||");
					AddFormField("orderstring", buffer.GetText());
				}
			}

			ExecuteOrSend();
			buffer.Clear();

			bag = new FieldBag();
			header = new TextBuffer();
			values = new TextBuffer();
			bag.SetText(response.GetData());
			// The first line break is found by trying "\r\n", then "\r", then "\n"; a reply with
			// none of them cannot be split and throws 519.
			buffer.Append('\r'); buffer.Append('\n');
			lineBreak = bag.IndexOf(buffer.GetText());
			if (lineBreak == -1) {
				buffer.Clear(); buffer.Append('\r');
				lineBreak = bag.IndexOf(buffer.GetText());
			}
			if (lineBreak == -1) {
				buffer.Clear(); buffer.Append('\n');
				lineBreak = bag.IndexOf(buffer.GetText());
			}
			if (lineBreak == -1) throw new CodedException(519, "Invalid response received which could not be parsed.");

			bag.SetText(response.GetData());
			bag.KeepRange(0, lineBreak);
			header.Set(bag.GetText());
			bag.SetText(response.GetData());
			// The value line starts one character past the break index, so after "\r\n" it begins
			// with '\n'; ParseQuotedFields reads only quoted text, so that character does not
			// reach the parsed values.
			bag.RemoveLeadingChars(lineBreak + 1);
			values.Set(bag.GetText());

			headerFields = new ValueList();
			valueFields = new ValueList();
			ParseQuotedFields(header.GetText(), headerFields);
			ParseQuotedFields(values.GetText(), valueFields);

			// For void and refund, header item 1 is the status; "0" maps value items 3, 4, 6 and 5
			// to slots 0, 1, 3 and 6 with the status in slot 2, while any other status puts the
			// status in slot 9 and the whole value line in slot 10.
			if (GetTransactionType() == 5 || GetTransactionType() == 3) {
				status = new TextBuffer();
				status.Set(headerFields.GetItemText(1));
				if (status.EqualsText("0")) {
					this.OnFieldParsed(0, valueFields.GetItemText(3));
					this.OnFieldParsed(1, valueFields.GetItemText(4));
					this.OnFieldParsed(2, status.GetText());
					this.OnFieldParsed(3, valueFields.GetItemText(6));
					this.OnFieldParsed(6, valueFields.GetItemText(5));
				} else {
					this.OnFieldParsed(9, status.GetText());
					this.OnFieldParsed(10, values.GetText());
				}
			} else {
				// For other types each header name is looked up in ResponseFieldMap, and the value
				// at the same column goes to the matching slot; headers with no match are ignored.
				for (j = 0; j < headerFields.GetCount(); j++) {
					for (m = 0; m < ResponseFieldMap.GetCount(); m++) {
						if (CompareOrdinal(ResponseFieldMap.GetItemText(m), headerFields.GetItemText(j)) == 0) {
							OnFieldParsed(m, valueFields.GetItemText(j));
						}
					}
				}
			}
			this.SetApprovedFlag();

			return result;
		}

		/// <summary>
		/// Appends every double-quoted substring of line to fields in order, for example "a","b"
		/// yields a then b; an unmatched final quote ends the scan, and quotes inside a value are
		/// not escaped.
		/// </summary>
		private int ParseQuotedFields(string line, ValueList fields) { int result = 0;
			TextBuffer text = new TextBuffer();
			int open = -1;
			int close = -1;
			text.Set(line);
			while (close < text.GetLength()) {
				// The search resumes just past the previous closing quote, so text between quoted
				// values, such as commas, is skipped.
				open = text.IndexOf('"', close + 1);
				if ( open == -1) break;
				close = text.IndexOf('"', open + 1);
				if ( close == -1) break;
				text.Slice(open + 1, close);
				fields.AddString(text.GetText());
				// Slice cuts the buffer down, so it is reloaded from the line before the next
				// search.
				text.Set(line);
			}
			
			return result;
		}
		
		/// <summary>
		/// Builds one XML TRANSACTION document with nested card, address, level 2, level 3,
		/// merchant and MPI sections, posts it as text/xml and maps the reply code to approval
		/// text.
		/// </summary>
		protected internal int BuildSterlingRequest() {
			int result = 0;
			TextBuffer xml;
			TextBuffer billing, shipping;
			int i;
			ValueList specialValues, specialNames;
			TextBuffer products, mpi;
			int item;
			MarkupParser parser;

			// Field 0 and the transaction id are both required; field 0 is written again inside
			// MERCHANT_KEY.
			if (LengthOf(GetFieldValue(0)) == 0) {
				throw new CodedException(593, "You must set the MerchantLogin property (Sterling XML 'SECURENETID') for the Sterling gateway.");
			}
			if (LengthOf(GetTransactionId()) == 0) {
				throw new CodedException(593,"You must set the TransactionId property (Sterling XML 'OrderId') for the Sterling gateway.");
			}

			xml = new TextBuffer();
			xml.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			xml.Append("<TRANSACTION xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns=\"http://gateway.securenet.com/API/Contracts\">\n");
			Encoder.WriteElement(xml, GetFieldName(36), GetFieldValue(36), true);
			Encoder.WriteElement(xml, GetFieldName(41), GetFieldValue(41));

			// The CARD block is written only when field 4, field 2 or magnetic stripe data is
			// present.
			if (LengthOf(GetFieldValue(4)) > 0 || LengthOf(GetFieldValue(2)) > 0 || LengthOf(CardData.GetMagneticStripe()) > 0) {
				xml.Append("<CARD>\n");
				Encoder.WriteElement(xml, GetFieldName(5), GetFieldValue(5));
				Encoder.WriteElement(xml, GetFieldName(4), GetFieldValue(4));
				Encoder.WriteElement(xml, GetFieldName(2), FormatExpirationDate(2));
				Encoder.WriteElement(xml, GetFieldName(9), GetFieldValue(9));
				Encoder.WriteElement(xml, GetFieldName(10), GetFieldValue(10));
				xml.Append("</CARD>\n");
			}

			// Each type maps to a fixed CODE value; types 3 and 4 share one code and types 5 and 7
			// share another, and any other type writes no CODE element.
			switch (GetTransactionType()) {
				case 0 :
					Encoder.WriteElement(xml, "CODE", "0100");
					break;
				case 1 :
					Encoder.WriteElement(xml, "CODE", "0000");
					break;
				case 2:
					Encoder.WriteElement(xml, "CODE", "0200");
					break;
				case 4:
					Encoder.WriteElement(xml, "CODE", "0500");
					break;
				case 6:
					Encoder.WriteElement(xml, "CODE", "0300");
					break;
				case 3:
					Encoder.WriteElement(xml, "CODE", "0500");
					break;
				case 7:
					Encoder.WriteElement(xml, "CODE", "0400");
					break;
				case 5:
					Encoder.WriteElement(xml, "CODE", "0400");
					break;
			}

			Encoder.WriteElement(xml, GetFieldName(13), GetFieldValue(13));
			billing = new TextBuffer();
			shipping = new TextBuffer();

			// Billing and shipping elements are collected into their own buffers and then written
			// as the text of a single wrapping element each.
			Encoder.WriteElement(billing, GetFieldName(16), GetFieldValue(16));
			Encoder.WriteElement(billing, GetFieldName(18), GetFieldValue(18));
			Encoder.WriteElement(billing, GetFieldName(21), GetFieldValue(21));
			Encoder.WriteElement(billing, GetFieldName(22), GetFieldValue(22));
			Encoder.WriteElement(billing, GetFieldName(14), GetFieldValue(14));
			Encoder.WriteElement(billing, GetFieldName(15), GetFieldValue(15));
			Encoder.WriteElement(billing, GetFieldName(23), GetFieldValue(23));
			Encoder.WriteElement(billing, GetFieldName(19), GetFieldValue(19));
			Encoder.WriteElement(billing, GetFieldName(20), GetFieldValue(20));
			Encoder.WriteElement(xml, "CUSTOMER_BILL", billing.GetText());
			Encoder.WriteElement(shipping, GetFieldName(27), GetFieldValue(27));
			Encoder.WriteElement(shipping, GetFieldName(29), GetFieldValue(29));
			Encoder.WriteElement(shipping, GetFieldName(32), GetFieldValue(32));
			Encoder.WriteElement(shipping, GetFieldName(25), GetFieldValue(25));
			Encoder.WriteElement(shipping, GetFieldName(26), GetFieldValue(26));
			Encoder.WriteElement(shipping, GetFieldName(30), GetFieldValue(30));
			Encoder.WriteElement(shipping, GetFieldName(31), GetFieldValue(31));
			Encoder.WriteElement(xml, "CUSTOMER_SHIP", shipping.GetText());
			Encoder.WriteElement(xml, "DCI", "0");
			Encoder.WriteElement(xml, "INSTALLMENT_SEQUENCENUM", "0");
			Encoder.WriteElement(xml, GetFieldName(39), GetFieldValue(39));
			Encoder.WriteElement(xml, GetFieldName(40), GetFieldValue(40));

			// The LEVEL2 section is written only for a non-empty aggregate, and ends with every
			// special name/value pair level2Data holds.
			if (LengthOf(GetLevel2Aggregate()) > 0) {
				level2Data.ReadXml(GetLevel2Aggregate());
				xml.Append("<LEVEL2>");
				Encoder.WriteElement(xml, GetLevel2FieldName(5), GetLevel2FieldValue(5));
				Encoder.WriteElement(xml, GetLevel2FieldName(6), GetLevel2FieldValue(6));
				Encoder.WriteElement(xml, GetLevel2FieldName(0), GetLevel2FieldValue(0));
				Encoder.WriteElement(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1));
				for (i = 0; i < level2Data.GetSpecialCount(); i++) {
					Encoder.WriteElement(xml, level2Data.GetSpecialName(i), level2Data.GetSpecialValue(i));
				}
				xml.Append("</LEVEL2>");
			}

			if (LengthOf(GetLevel3Aggregate()) > 0) {
				// Each line item becomes a LEVEL3PRODUCT with a fixed set of field indexes
				// followed by its own special fields; the special-field lists are cleared per item
				// so values from one item do not carry into the next.
				lineItems.LoadLevel3Xml(GetLevel3Aggregate());
				xml.Append("<LEVEL3>");
				// products
				specialNames = new ValueList();
				specialValues = new ValueList();
				products = new TextBuffer();

				for (item = 0; item < lineItems.GetLineItemCount(); item++) {
					products.Append("<LEVEL3PRODUCT>");
					Encoder.WriteElement(products, GetLevel3FieldName(1), GetLevel3FieldValue(item, 1));
					Encoder.WriteElement(products, GetLevel3FieldName(7), GetLevel3FieldValue(item, 7));
					Encoder.WriteElement(products, GetLevel3FieldName(8), GetLevel3FieldValue(item, 8));
					Encoder.WriteElement(products, GetLevel3FieldName(6), GetLevel3FieldValue(item, 6));
					Encoder.WriteElement(products, GetLevel3FieldName(2), GetLevel3FieldValue(item, 2));
					Encoder.WriteElement(products, GetLevel3FieldName(9), GetLevel3FieldValue(item, 9));
					Encoder.WriteElement(products, GetLevel3FieldName(0), GetLevel3FieldValue(item, 0));
					Encoder.WriteElement(products, GetLevel3FieldName(11), GetLevel3FieldValue(item, 11));
					Encoder.WriteElement(products, GetLevel3FieldName(12), GetLevel3FieldValue(item, 12));
					Encoder.WriteElement(products, GetLevel3FieldName(13), GetLevel3FieldValue(item, 13));
					Encoder.WriteElement(products, GetLevel3FieldName(4), GetLevel3FieldValue(item, 4));
					Encoder.WriteElement(products, GetLevel3FieldName(5), GetLevel3FieldValue(item, 5));
					specialNames.Clear(); specialValues.Clear();
					lineItems.FilterSpecialFields(item, specialNames, specialValues);
					for (i = 0; i < specialNames.GetCount(); i++) {
						Encoder.WriteElement(products, specialNames.GetItemText(i), specialValues.GetItemText(i));
					}
					
					products.Append("</LEVEL3PRODUCT>");
				}
				Encoder.WriteElement(xml, "LEVEL3PRODUCTS", products.GetText());
				
				Encoder.WriteElement(xml, GetLevel2FieldName(3), GetLevel2FieldValue(3));
				Encoder.WriteElement(xml, GetLevel2FieldName(4), GetLevel2FieldValue(4));
				specialNames.Clear(); specialValues.Clear();
				// Passing -1 to FilterSpecialFields fetches the special fields that are not tied
				// to one item and writes them at the LEVEL3 level.
				lineItems.FilterSpecialFields(-1, specialNames, specialValues);
				for (i = 0; i < specialNames.GetCount(); i++) {
					Encoder.WriteElement(xml, specialNames.GetItemText(i), specialValues.GetItemText(i));
				}
				xml.Append("</LEVEL3>");
			}

			xml.Append("<MERCHANT_KEY>\n");
			Encoder.WriteElement(xml, "GROUPID", "0");
			Encoder.WriteElement(xml, GetFieldName(1), GetFieldValue(1));
			Encoder.WriteElement(xml, GetFieldName(0), GetFieldValue(0));
			xml.Append("</MERCHANT_KEY>\n");
			Encoder.WriteElement(xml, "METHOD", "CC");

			mpi = new TextBuffer();
			Encoder.WriteElement(mpi, GetFieldName(47), GetFieldValue(47));
			Encoder.WriteElement(mpi, GetFieldName(45), GetFieldValue(45));
			Encoder.WriteElement(xml, "MPI", mpi.GetText());

			Encoder.WriteElement(xml, GetFieldName(38), GetFieldValue(38), true);
			Encoder.WriteElement(xml, "OVERRIDE_FROM", "0");
			Encoder.WriteElement(xml, GetFieldName(42), GetFieldValue(42));
			Encoder.WriteElement(xml, "RETAIL_LANENUM", "0");
			Encoder.WriteElement(xml, GetFieldName(44), GetFieldValue(44));
			Encoder.WriteElement(xml, "TOTAL_INSTALLMENTCOUNT", "0");
			Encoder.WriteElement(xml, "TRANSACTION_SERVICE", "0");
			xml.Append("</TRANSACTION>");

			SetRequestContentType("text/xml");
			SetRequestBody(xml.GetText());
			
			// When ExecuteRequest throws CodedException, the reply is parsed as HTML and the text
			// of /HTML/BODY/P, if present, becomes the error text with code "3"; without that node
			// the exception is swallowed with the response left as it was.
			try {
				ExecuteRequest();
				AddPathSegment(response.GetData());
			} catch (CodedException) {
				parser = new MarkupParser(null, new object());
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				if (parser.HasNode("/HTML/BODY/P")) {
					parser.ValidatePath("/HTML/BODY/P");
					response.SetErrorText(parser.GetCurrentValue()); response.SetCode("3");
				}
			}

			// Codes "1", "2" and "3" map to fixed response text; approval also clears the error
			// text, and any other code keeps the text it has.
			if (response.Code.EqualsText("1")) {
				response.SetText("Approved"); response.SetErrorText("");
			} else if (response.Code.EqualsText("2")) {
				response.SetText("Declined");
			} else if (response.Code.EqualsText("3")) {
				response.SetText("Error / Invalid Data");
			}
			return result;
		}

		/// <summary>
		/// Posts form fields to a URL ending in "creditcard.asmx/" followed by the operation name
		/// for the type, then reads the reply as XML through ResponseFieldMap.
		/// </summary>
		protected internal int BuildCreditCardRequest() {
			int result = 0;
			TextBuffer url;
			int index;

			// Refund clears the card, the address fields and the description; void clears the
			// card, the description and only some address fields, before AddRequestFields runs.
			if ( GetTransactionType() == 3) { // REFUND
				CardData.Clear(); BillingAddressData.ClearFields();
				SetTransactionDesc("");
			} else if (GetTransactionType() == 5 ) { // VOID
				CardData.Clear(); BillingAddressData.SetAddress(""); BillingAddressData.SetFirstName(""); BillingAddressData.SetLastName(""); BillingAddressData.SetFullName(""); BillingAddressData.SetZip("");
				SetTransactionDesc("");
			}
			AddRequestFields(true);
			// A swiped card has its track parsed first so the card number and expiry sent below
			// come from the track.
			if ( !CardData.IsKeyed() ) {
				CardData.ParseTrack();
			}

			AddFormField("CardNumber", CardData.GetNumber());
			AddFormField("Expiration", CardData.GetExpDate());
			AddFormField("TrackData", CardData.GetMagneticStripe());
			AddLevel2Fields(true);
			
			if (LengthOf(GetLevel2Aggregate()) > 0) {
				// The tax-exempt flag is inverted onto TaxIndicator: 1 sends "2" and 2 sends "1";
				// any other value sends nothing.
				if (level2Data.GetTaxExempt() == 1) {
					AddFormField("TaxIndicator", "2");
				} else if (level2Data.GetTaxExempt() == 2) {
					AddFormField("TaxIndicator", "1");
				}
			}

			url = new TextBuffer();
			url.Set(GetCardIssueNumber()); url.Trim();
			// The base is cut at any existing "creditcard.asmx" and a '/' is ensured, so
			// "base/creditcard.asmx/X" and "base" both become "base/creditcard.asmx/" plus the
			// operation name.
			index = url.IndexOf("creditcard.asmx");
			if (index != -1) url.Slice(0, index);
			if (!url.EndsWith("/")) url.Append("/");
			url.Append("creditcard.asmx/");
			url.Append(OperationNames.GetItemText(GetTransactionType()));
			base.SetGatewayUrl(url.GetText());
			ExecuteOrSend();
			ParseXmlFields(ResponseFieldMap, response.GetData(), "/[1]/");

			this.SetApprovedFlag();

			return result;
		}

		/// <summary>
		/// Sends form fields, switching the URL for capture, credit and void when the base matches
		/// one of two known endpoints, then parses the '|'-separated reply.
		/// </summary>
		protected internal int BuildTransFirstRequest() {
			int result = 0;
			ValueList positions;

			// Void and capture send only fields 0, 1, 42 and 44; all other types send the full
			// request fields plus eCommerce=Y.
			if (GetTransactionType() == 5 || GetTransactionType() == 2) {
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(42), GetFieldValue(42));
				AddFormField(GetFieldName(44), GetFieldValue(44));
			} else {
				AddRequestFields(false);
				AddFormField("eCommerce", "Y");
			}
			// The page is replaced only when the base equals the test address or Endpoint exactly;
			// types other than 2, 4 and 5, or any other base, keep the URL unchanged.
			if (CompareOrdinal("https://web.cert.transfirst.com/elink/AuthPD.asp", GetCardIssueNumber()) == 0) {
				switch (GetTransactionType()) {
					case 2: // CAPTURE
						base.SetGatewayUrl("https://web.cert.transfirst.com/eLink/settlepd.asp");
						break;
					case 4: // CREDIT
						base.SetGatewayUrl("https://web.cert.transfirst.com/eLink/creditpd.asp");
						break;
					case 5: // VOID
						base.SetGatewayUrl("https://web.cert.transfirst.com/eLink/voidpd.asp");
						break;
				}
			} else if (CompareOrdinal(Endpoint.GetText(), GetCardIssueNumber()) == 0) {
				switch (GetTransactionType()) {
					case 2: // CAPTURE
						base.SetGatewayUrl("https://epaysecure1.transfirst.com/eLink/settlepd.asp");
						break;
					case 4: // CREDIT
						base.SetGatewayUrl("https://epaysecure1.transfirst.com/eLink/creditpd.asp");
						break;
					case 5: // VOID
						base.SetGatewayUrl("https://epaysecure1.transfirst.com/eLink/voidpd.asp");
						break;
				}
			}

			ExecuteOrSend();

			positions = new ValueList();
			// Capture and credit use one twelve-entry position list and void another, passed to
			// SplitFields with '|'; all other types are split directly by AddCharField.
			if (GetTransactionType() == 2 || GetTransactionType() == 4) {
				positions.AddString("8");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("9");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("5");
				positions.AddString("0");
				positions.AddString("13");
				positions.AddString("-1");
				positions.AddString("-1");
				SplitFields(positions, response.GetData(), '|', false);
			} else if (GetTransactionType() == 5) {
				positions.AddString("6");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("7");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("-1");
				positions.AddString("0");
				positions.AddString("11");
				positions.AddString("-1");
				positions.AddString("-1");
				SplitFields(positions, response.GetData(), '|', false);
			} else {
				AddCharField(response.GetData(), '|', false);
			}

			this.SetApprovedFlag();
			return result;
		}

		/// <summary>
		/// Builds name=value form fields whose set depends on the type, entry source and level 2
		/// and level 3 data, then sends them and parses the name=value reply.
		/// </summary>
		protected internal int BuildTransactionParameters() {
			int result = 0;
			int i;
			TextBuffer pin, purchaseLevel, name;
			int item, field;

			// Void, capture and refund send the identifying fields 0, 1, 35, 42 and 36; only
			// capture adds field 38.
			if (GetTransactionType() == 5 || GetTransactionType() == 2 || GetTransactionType() == 3) {
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(35), GetFieldValue(35));
				AddFormField(GetFieldName(42), GetFieldValue(42));
				AddFormField(GetFieldName(36), GetFieldValue(36));
				if (GetTransactionType() == 2) {
					AddFormField(GetFieldName(38), GetFieldValue(38));
				}
			} else if (GetTransactionType() == 4 || GetTransactionType() == 7) {
				AddFormField(GetFieldName(0), GetFieldValue(0));
				AddFormField(GetFieldName(1), GetFieldValue(1));
				AddFormField(GetFieldName(35), GetFieldValue(35));
				// Entry source 0 sends field 9 and sources 1 or 6 send field 10; any other source
				// sends the keyed card fields with a formatted expiry.
				if (CardData.GetEntryDataSource() == 0) {
					AddFormField(GetFieldName(9), GetFieldValue(9));
				} else if (CardData.GetEntryDataSource() == 1 || CardData.GetEntryDataSource() == 6) {
					AddFormField(GetFieldName(10), GetFieldValue(10));
				} else {
					AddFormField(GetFieldName(4), GetFieldValue(4));
					AddFormField(GetFieldName(2), FormatExpirationDate(2));
					AddFormField(GetFieldName(5), GetFieldValue(5));
					AddFormField(GetFieldName(6), GetFieldValue(6));
				}
				AddFormField(GetFieldName(38), GetFieldValue(38));
				// Type 7 adds each field from 13 to 24 whose name is not "NULL" and whose value is
				// non-empty; type 4 sends field 36 instead.
				if (GetTransactionType() == 7) {
					for (i = 13; i <= 24; i++) {
						if (CompareOrdinal(GetFieldName(i), "NULL") != 0 && LengthOf(GetFieldValue(i)) > 0) {
							AddFormField(GetFieldName(i), GetFieldValue(i));
						}
					}
				} else {
					AddFormField(GetFieldName(36), GetFieldValue(36));
				}
			} else {
				AddRequestFields(false);
			}
			if (GetTransactionType() == 0 || GetTransactionType() == 1) {
				AddFormField("partialauth", GetFieldValue(43));
			}
			// The pin form field is the concatenation of fields 11 and 12 and is sent only when
			// both are non-empty.
			if (LengthOf(GetFieldValue(11)) > 0 && LengthOf(GetFieldValue(12)) > 0) {
				pin = new TextBuffer();
				pin.Set(GetFieldValue(11)); pin.Append(GetFieldValue(12));
				AddFormField("pin", pin.GetText());
			}
			AddLevel2Fields(false);

			purchaseLevel = new TextBuffer();
			// purchaselevel becomes "2" for a level 2 aggregate and "3" whenever level 3 data
			// exists, even without level 2; with neither it is not sent.
			if (LengthOf(GetLevel2Aggregate()) > 0) {
				if (level2Data.GetTaxExempt() == 1) {
					AddFormField("taxidentifier", "taxexempt");
				} else if (level2Data.GetTaxExempt() == 2) {
					AddFormField("taxidentifier", "localsales");
				}
				purchaseLevel.Set("2");
			}
			if (level3Aggregate.GetLength() > 0) {
				purchaseLevel.Set("3");
				name = new TextBuffer();
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());
				for (item = 0; item < lineItems.GetLineItemCount(); item++) {
					for (field = 0; field < LineItemFieldMap.GetCount(); field++) {
						if (LengthOf(GetLevel3FieldValue(item, field)) > 0) {
							// Each line item field name gets a 1-based item number, for example
							// item 0 of a field named "x" becomes "x1"; only non-empty values are
							// sent.
							name.Set(GetLevel3FieldName(field)); name.Append(item + 1);
							// Field 10 is sent as "localsales" when its value is exactly "True"
							// and as "taxexempt" for any other value.
							if (field == 10) {
								AddFormField(name.GetText(), CompareOrdinal(GetLevel3FieldValue(item, field), "True") == 0? "localsales":"taxexempt");
							} else {
								AddFormField(name.GetText(), GetLevel3FieldValue(item, field));
							}
						}
					}
				}
			}
			if (purchaseLevel.GetLength() > 0) {
				AddFormField("purchaselevel", purchaseLevel.GetText());
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();
			return result;
		}
	}
}
