/*
 * Builds and sends the outgoing request for each supported wire format: an invoice form with
 * embedded XML, an XML body built from collected form parts, a URL-encoded form, a SOAP envelope,
 * a plain XML request, an XML-RPC call, and a tilde-delimited parameter list. Every sender follows
 * the same path: read card, address and level 2/3 data through the numbered field accessors, write
 * it into TextBuffer instances, hand the result to SetRequestBody or AddFormField, then call
 * ExecuteRequest or ExecuteOrSend and pass response.GetData() to a parser. Small private helpers
 * append single elements or pairs and skip empty values, so absent fields never reach the wire.
 * The level 2 and level 3 accessors are read only after level2Data.ReadXml or
 * lineItems.LoadLevel3Xml has loaded the aggregate.
 */
using System;
using System.Security;
namespace PaymentGateway
{
	internal partial class CreditCardGateway : GatewayFieldConfigurator
	{
		/// <summary>
		/// Sends card and customer data as form fields, with a nested XML block in the ExtData
		/// field. The address is built first, then placed inside the customer data, which is
		/// wrapped in BillTo and stored as the Invoice element of ExtData. Returns 0; the reply is
		/// handed to AddPathSegment.
		/// </summary>
		protected internal int SendInvoiceRequest()
		{
			int result=0;
			TextBuffer address, customer, billTo, extData;
			// Card data that was not keyed is parsed from its track before the number, expiry date
			// and magnetic stripe are read below.
			bool skip=CardData.IsKeyed();
			if (!skip)
			{
				CardData.ParseTrack();
			}
			AddFormField(this.GetFieldName(0), GetFieldValue(0));
			AddFormField(this.GetFieldName(1), GetFieldValue(1));
			AddFormField(this.GetFieldName(35), GetFieldValue(35));
			AddFormField(this.GetFieldName(4), CardData.GetNumber());
			AddFormField(this.GetFieldName(2), CardData.GetExpDate());
			AddFormField("MagData", CardData.GetMagneticStripe());
			// Field 11 becomes a form field only when it has text, so an empty value is left out
			// rather than sent blank.
			skip = base.LengthOf(GetFieldValue(11)) <= 0;
			if (!skip)
			{
				AddFormField(this.GetFieldName(11), GetFieldValue(11));
			}
			AddFormField(this.GetFieldName(7), GetFieldValue(7));
			AddFormField(this.GetFieldName(36), GetFieldValue(36));
			AddFormField(this.GetFieldName(40), GetFieldValue(40));
			AddFormField(this.GetFieldName(42), GetFieldValue(42));
			AddFormField(this.GetFieldName(20), GetFieldValue(20));
			AddFormField(this.GetFieldName(16), GetFieldValue(16));
			AddFormField(this.GetFieldName(5), GetFieldValue(5));
			// Fields 16 and 20 are also sent as flat form fields above; here they are written
			// again as child elements of the address block.
			address = new TextBuffer();
			base.Encoder.WriteElement(address, this.GetFieldName(16), GetFieldValue(16));
			base.Encoder.WriteElement(address, this.GetFieldName(18), GetFieldValue(18));
			base.Encoder.WriteElement(address, this.GetFieldName(19), GetFieldValue(19));
			base.Encoder.WriteElement(address, this.GetFieldName(20), GetFieldValue(20));
			base.Encoder.WriteElement(address, this.GetFieldName(21), GetFieldValue(21));
			customer = new TextBuffer();
			base.Encoder.WriteElement(customer, this.GetFieldName(14), GetFieldValue(14));
			// The finished address markup becomes the text of an Address element inside the
			// customer block.
			base.Encoder.WriteElement(customer, "Address", address.GetText());
			base.Encoder.WriteElement(customer, this.GetFieldName(22), GetFieldValue(22));
			base.Encoder.WriteElement(customer, this.GetFieldName(23), GetFieldValue(23));
			base.Encoder.WriteElement(customer, this.GetFieldName(24), GetFieldValue(24));
			billTo = new TextBuffer();
			// The BillTo wrapper is added only when at least one customer element was written, so
			// with no customer data Invoice receives an empty string.
			skip = customer.GetLength() <= 0;
			if (!skip)
			{
				billTo.Set("<BillTo>");
				billTo.Append(customer.GetText());
				billTo.Append("</BillTo>");
			}
			extData = new TextBuffer();
			base.Encoder.WriteElement(extData, this.GetFieldName(41), GetFieldValue(41));
			base.Encoder.WriteElement(extData, this.GetFieldName(44), GetFieldValue(44));
			base.Encoder.WriteElement(extData, this.GetFieldName(13), GetFieldValue(13));
			base.Encoder.WriteElement(extData, this.GetFieldName(6), GetFieldValue(6));
			base.Encoder.WriteElement(extData, this.GetFieldName(12), GetFieldValue(12));
			// Loads the level 2 aggregate so that the two GetLevel2Field calls below read the
			// current values; without this they would read whatever an earlier request left in
			// level2Data.
			level2Data.ReadXml(this.GetLevel2Aggregate());
			base.Encoder.WriteElement(extData, GetLevel2FieldName(1), GetLevel2FieldValue(1));
			base.Encoder.WriteElement(extData, GetLevel2FieldName(0), GetLevel2FieldValue(0));
			base.Encoder.WriteElement(extData, "Invoice", billTo.GetText());
			AddFormField("ExtData", extData.GetText());
			ExecuteOrSend();
			AddPathSegment(response.GetData());
			return result;
		}
		/// <summary>
		/// Collects the request fields as form parts, then turns every part into one XML element of
		/// the request body instead of sending them as form data. Returns 0.
		/// </summary>
		protected internal int SendIssueRequest()
		{
			int result=0;
			AddRequestFields(false);
			TextBuffer startDate, body;
			int i;
			FormDataPart part;
			bool skip = base.LengthOf(GetCardIssueNumber()) <= 0;
			// The issue number is added only when it is non-empty.
			if (!skip) AddFormField("IssueNumber", GetCardIssueNumber());
			// The start date is skipped only when both month and year are empty. Month and year
			// are joined with no separator, so month "04" and year "21" give "0421".
			skip = base.LengthOf(GetCardStartMonth()) <= 0 && !(base.LengthOf(GetCardStartYear()) > 0);
			if (!skip)
			{
				startDate = new TextBuffer();
				startDate.Set(GetCardStartMonth());
				startDate.Append(GetCardStartYear());
				AddFormField("DateStart", startDate.GetText());
			}
			body = new TextBuffer();
			body.Append("");
			i = 0;
			// Each collected part is written as an element whose name is the part's disposition
			// name and whose text is its content id, in the order the parts were added.
			while (i < base.GetFormPartCount())
			{
				part = GetFormPart(i);
				base.Encoder.WriteElement(body, part.GetDispositionName(), part.GetContentId());
				i++;
			}
			body.Append("");
			// The part count is reset only after the loop, because the loop reads those parts;
			// from here on the data travels only in the request body.
			base.SetPartCount(0);
			SetRequestBody(body.GetBytes());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}
		/// <summary>
		/// Sends every collected form part as a URL-encoded name=value&amp; body ending with the
		/// endofdata&amp; marker, then reads the name/value reply. Returns 0.
		/// </summary>
		protected internal int SendFormEncodedRequest()
		{
			int result=0;
			int index;
			TextBuffer body;
			int i;
			FormDataPart part;
			// For transaction types 2 and 5, card, billing address, description and amount are
			// cleared before the fields are collected, so none of them are sent.
			bool skip = GetTransactionType() != 2 && !(GetTransactionType() == 5);
			if (!skip)
			{
				CardData.Clear();
				BillingAddressData.ClearFields();
				this.SetTransactionDesc("");
				this.SetTransactionAmount("");
			}
			// For types 2, 6 and 5, the pg_avs_method extra field is blanked by setting both its
			// name and its value to empty rather than removing it, which keeps the name and value
			// lists at matching indexes.
			skip = GetTransactionType() != 2 && GetTransactionType() != 6 && !(GetTransactionType() == 5);
			if (!skip)
			{
				index = ExtraFieldNames.IndexOfItem("pg_avs_method");
				skip = index < 0;
				if (!skip)
				{
					ExtraFieldNames.SetItem(index, "");
					ExtraFieldValues.SetItem(index, "");
				}
			}
			// Fields must be collected here, after the clearing above, so the emptied values are
			// what AddRequestFields sees.
			AddRequestFields(false);
			AddLevel2Fields(false);
			body = new TextBuffer();
			i = 0;
			while (i < base.GetFormPartCount())
			{
				part = GetFormPart(i);
				// For types 2 and 5, a part named like field 43 is dropped from the body; every
				// other part is encoded. For any other type, no part is dropped.
				skip = !(GetTransactionType() == 2 || GetTransactionType() == 5) || CompareText(part.GetDispositionName(), this.GetFieldName(43)) != 0;
				if (!skip)
				{
				}
				else
				{
					// With parts x=1 and y=2 the body becomes "x=1&y=2&" and, after the marker
					// below, "x=1&y=2&endofdata&".
					body.AppendUrlEncoded(part.GetDispositionName());
					body.Append('=');
					body.AppendUrlEncoded(part.GetContentId());
					body.Append('&');
				}
				i++;
			}
			body.Append("endofdata&");
			SetRequestBody(body.GetBytes());
			ExecuteRequest();
			// The reply is parsed as name/value pairs before response.WriteFields is called, so
			// WriteFields works on the fields just parsed.
			AddNameValue(response.GetData());
			response.WriteFields();
			return result;
		}
		/// <summary>
		/// Builds a SOAP envelope whose body element is named by field 35 and holds client
		/// credentials plus one parameter block chosen by transaction type. It sets a matching
		/// SoapAction header, posts the envelope as text/xml, and reads the address and postal-code
		/// AVS results from the reply. Returns 0; an unsupported type or a failed request throws
		/// CodedException.
		/// </summary>
		protected internal int SendSoapRequest()
		{
			int result=0;
			TextBuffer envelope = new TextBuffer();
			TextBuffer soapAction = new TextBuffer();
			envelope.Append("<?xml version=\"1.0\"?>\r\n");
			envelope.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
			envelope.Append("<soap:Body>\r\n");
			envelope.Append("<");
			envelope.Append(GetFieldValue(35));
			// This root element declares the "i" prefix that AppendCreditCardTransaction relies on
			// for the i:type attribute of each line item.
			envelope.Append(" xmlns=\"http://3DSI.org/WebServices/CreditCardTransaction\" xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\">\r\n");
			envelope.Append("<clientCredentials>");
			// Leaf values are escaped before AppendXmlElement is called, because that helper
			// inserts its value text unchanged.
			AppendXmlElement(envelope, "ClientCode", SecurityElement.Escape(GetPaymentWorkSuiteClientCode()), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
			AppendXmlElement(envelope, this.GetFieldName(1), SecurityElement.Escape(GetFieldValue(1)), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
			AppendXmlElement(envelope, this.GetFieldName(0), SecurityElement.Escape(GetFieldValue(0)), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
			envelope.Append("</clientCredentials>");
			// Each case sets the SOAP action and writes its own parameter wrapper. Types 1, 7, 4
			// and 0 also write an AddOrUpdateCard element, taken from the extra fields, ahead of
			// the wrapper.
			switch (GetTransactionType())
			{
				case 1:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/Authorize");
					AppendXmlElement(envelope, "AddOrUpdateCard", SecurityElement.Escape(base.FindExtraFieldValue("AddOrUpdateCard")), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					envelope.Append("<authorizeParams>\r\n");
					AppendCreditCardTransaction(envelope);
					AppendTerminalIdentifier(envelope);
					envelope.Append("</authorizeParams>\r\n");
					break;
				}
				case 7:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/CardVerification");
					AppendXmlElement(envelope, "AddOrUpdateCard", SecurityElement.Escape(base.FindExtraFieldValue("AddOrUpdateCard")), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					envelope.Append("<cardVerificationParams>\r\n");
					// Card verification writes the card element directly inside its parameter
					// block rather than inside a CreditCardTransaction element; AppendCreditCard
					// picks its namespace on this basis.
					AppendCreditCard(envelope);
					AppendTerminalIdentifier(envelope);
					AppendXmlElement(envelope, this.GetFieldName(38), SecurityElement.Escape(GetFieldValue(38)), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					envelope.Append("</cardVerificationParams>\r\n");
					break;
				}
				case 2:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/Capture");
					envelope.Append("<captureParams>\r\n");
					AppendCreditCardTransaction(envelope);
					AppendTerminalIdentifier(envelope);
					envelope.Append("</captureParams>\r\n");
					break;
				}
				case 4:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/Credit");
					AppendXmlElement(envelope, "AddOrUpdateCard", SecurityElement.Escape(base.FindExtraFieldValue("AddOrUpdateCard")), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					envelope.Append("<creditParams>\r\n");
					AppendCreditCardTransaction(envelope);
					AppendTerminalIdentifier(envelope);
					envelope.Append("</creditParams>\r\n");
					break;
				}
				case 6:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/Force");
					envelope.Append("<forceParams>\r\n");
					// For type 6, field 41 is written before the transaction element; for type 3,
					// field 42 is written after it; for type 5, only field 42 and the terminal
					// identifier are written.
					AppendXmlElement(envelope, this.GetFieldName(41), SecurityElement.Escape(GetFieldValue(41)), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					AppendCreditCardTransaction(envelope);
					AppendTerminalIdentifier(envelope);
					envelope.Append("</forceParams>\r\n");
					break;
				}
				case 3:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/Refund");
					envelope.Append("<refundParams>\r\n");
					AppendCreditCardTransaction(envelope);
					AppendXmlElement(envelope, this.GetFieldName(42), SecurityElement.Escape(GetFieldValue(42)), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					AppendTerminalIdentifier(envelope);
					envelope.Append("</refundParams>\r\n");
					break;
				}
				case 0:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/AuthorizeAndCapture");
					AppendXmlElement(envelope, "AddOrUpdateCard", SecurityElement.Escape(base.FindExtraFieldValue("AddOrUpdateCard")), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					envelope.Append("<authorizeAndCaptureParams>\r\n");
					AppendCreditCardTransaction(envelope);
					AppendTerminalIdentifier(envelope);
					envelope.Append("</authorizeAndCaptureParams>\r\n");
					break;
				}
				case 5:
				{
					soapAction.Append("http://3DSI.org/WebServices/CreditCardTransaction/ICreditCardTransaction/Void");
					envelope.Append("<voidParams>\r\n");
					AppendXmlElement(envelope, this.GetFieldName(42), SecurityElement.Escape(GetFieldValue(42)), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
					AppendTerminalIdentifier(envelope);
					envelope.Append("</voidParams>\r\n");
					break;
				}
				// Any type not listed throws error 511 before a header is set or anything is sent.
				default:
				{
					throw new CodedException(511, "Invalid transaction type for this gateway.");
				}
			}
			TextBuffer headers = new TextBuffer();
			envelope.Append("</");
			envelope.Append(GetFieldValue(35));
			envelope.Append(">\r\n");
			envelope.Append("</soap:Body>\r\n");
			envelope.Append("</soap:Envelope>\r\n");
			// The header block starts with the quoted SoapAction; any other configured headers
			// follow after a CRLF, so two header sets produce two header lines.
			headers.Set("SoapAction: \"");
			headers.Append(soapAction.GetText());
			headers.Append("\"");
			MarkupParser parser;
			TextBuffer avs;
			bool skip = base.LengthOf(GetOtherHeaders()) <= 0;
			if (!skip)
			{
				headers.Append("\r\n");
				headers.Append(GetOtherHeaders());
			}
			SetExtraHeaders(headers.GetText());
			this.SetRequestContentType("text/xml; charset=utf-8");
			SetRequestBody(envelope.GetBytes());
			// On failure, the reply body is stored and parsed as a tree. When the parser finds the
			// node, a new CodedException carries the original error code with the parsed text as
			// its message; otherwise the original exception is rethrown.
			try
			{
				ExecuteRequest();
			}
			catch (CodedException ex)
			{
				AddPathSegment(response.GetData());
				parser = new MarkupParser(null, new object()
				);
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				skip = !parser.HasNode("");
				if (!skip)
				{
					parser.ValidatePath("");
					throw new CodedException(ex.ErrorCode(), parser.GetCurrentValue());
				}
				throw ex;
			}
			// On success, the two AVS results are joined with a slash, so address "Y" and postal
			// code "N" become "Y/N", and the pair is reported as parsed field 5.
			avs = new TextBuffer();
			AddPathSegment(response.GetData());
			avs.Set(TryGetProperty("/Envelope/Body/[1]/[1]/AddressAvsResponse"));
			avs.Append("/");
			avs.Append(TryGetProperty("/Envelope/Body/[1]/[1]/PostalCodeAvsResponse"));
			this.OnFieldParsed(5, avs.GetText());
			return result;
		}
		/// <summary>
		/// Writes one XML element with namespace text and returns 0. An empty value writes nothing,
		/// so a wrapper whose inner buffer stayed empty is left out entirely. With no namespace,
		/// the element is written through the shared encoder. The value is inserted as is, so
		/// callers escape leaf text themselves and pass ready-built child markup unescaped.
		/// </summary>
		int AppendXmlElement(TextBuffer buffer, string name, string value, string ns)
		{
			int result=0;
			bool skip = !(base.LengthOf(value) == 0);
			if (!skip) return 0;
			skip = !(base.LengthOf(ns) == 0);
			if (!skip) return base.Encoder.WriteElement(buffer, name, value);
			buffer.Append("<");
			buffer.Append(name);
			buffer.Append("");
			buffer.Append(ns);
			buffer.Append("\">");
			buffer.Append(value);
			buffer.Append("</");
			buffer.Append(name);
			buffer.Append(">\r\n");
			return result;
		}
		/// <summary>
		/// Writes a CreditCardTransaction element: level 2 amounts, the card, several leaf fields,
		/// optional level 3 line items, then the remaining fields, in a fixed order. Returns 0.
		/// </summary>
		int AppendCreditCardTransaction(TextBuffer buffer)
		{
			int result=0;
			TextBuffer element = new TextBuffer();
			TextBuffer definitionsNs = new TextBuffer();
			TextBuffer transactionNs = new TextBuffer();
			definitionsNs.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
			transactionNs.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions.CreditCardTransactionDefinitions");
			// Loads the level 2 aggregate before any level 2 value below is read.
			level2Data.ReadXml(this.GetLevel2Aggregate());
			buffer.Append("<CreditCardTransaction xmlns=\"http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters\">");
			element.Clear();
			// Level 2 fields 5, 6 and 1 form the AdditionalAmounts group; if all three write
			// nothing, the group is omitted.
			base.Encoder.WriteElement(element, GetLevel2FieldName(5), GetLevel2FieldValue(5));
			base.Encoder.WriteElement(element, GetLevel2FieldName(6), GetLevel2FieldValue(6));
			base.Encoder.WriteElement(element, GetLevel2FieldName(1), GetLevel2FieldValue(1));
			AppendXmlElement(buffer, "AdditionalAmounts", element.GetText(), transactionNs.GetText());
			AppendCreditCard(buffer);
			AppendXmlElement(buffer, this.GetFieldName(37), SecurityElement.Escape(GetFieldValue(37)), transactionNs.GetText());
			AppendXmlElement(buffer, GetLevel2FieldName(0), SecurityElement.Escape(GetLevel2FieldValue(0)), transactionNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(40), SecurityElement.Escape(GetFieldValue(40)), transactionNs.GetText());
			AppendXmlElement(buffer, "InvoiceDate", SecurityElement.Escape(base.FindExtraFieldValue("InvoiceDate")), transactionNs.GetText());
			int i;
			// Line items are written only when a level 3 aggregate is set; otherwise no LineDetail
			// element appears.
			bool skip = base.LengthOf(this.GetLevel3Aggregate()) <= 0;
			if (!skip)
			{
				lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());
				element.Clear();
				i = 0;
				while (i < lineItems.GetLineItemCount())
				{
					// The i:type attribute uses the "i" prefix declared on the root element by
					// SendSoapRequest.
					element.Append("<LineItemDetail i:type=\"LineItemDetailPurchasing\">");
					// Line numbers are 1-based: the first item (i = 0) gets LineNumber 1 and the
					// third gets 3.
					base.Encoder.WriteIntElement(element, "LineNumber", i + 1);
					base.Encoder.WriteElement(element, GetLevel3FieldName(1), this.GetLevel3FieldValue(i, 1));
					base.Encoder.WriteElement(element, GetLevel3FieldName(3), this.GetLevel3FieldValue(i, 3));
					base.Encoder.WriteElement(element, GetLevel3FieldName(7), this.GetLevel3FieldValue(i, 7));
					base.Encoder.WriteElement(element, GetLevel3FieldName(5), this.GetLevel3FieldValue(i, 5));
					base.Encoder.WriteElement(element, GetLevel3FieldName(6), this.GetLevel3FieldValue(i, 6));
					base.Encoder.WriteElement(element, GetLevel3FieldName(0), this.GetLevel3FieldValue(i, 0));
					base.Encoder.WriteElement(element, GetLevel3FieldName(11), this.GetLevel3FieldValue(i, 11));
					base.Encoder.WriteElement(element, GetLevel3FieldName(9), this.GetLevel3FieldValue(i, 9));
					base.Encoder.WriteElement(element, GetLevel3FieldName(4), this.GetLevel3FieldValue(i, 4));
					element.Append("</LineItemDetail>");
					i++;
				}
				AppendXmlElement(buffer, "LineDetail", element.GetText(), transactionNs.GetText());
			}
			AppendXmlElement(buffer, this.GetFieldName(39), SecurityElement.Escape(GetFieldValue(39)), transactionNs.GetText());
			AppendXmlElement(buffer, GetLevel2FieldName(3), SecurityElement.Escape(GetLevel2FieldValue(3)), transactionNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(36), SecurityElement.Escape(GetFieldValue(36)), transactionNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(38), SecurityElement.Escape(GetFieldValue(38)), transactionNs.GetText());
			buffer.Append("</CreditCardTransaction>");
			return result;
		}
		/// <summary>
		/// Writes a CreditCard element holding billing address, card fields, cardholder, expiry and
		/// shipping address. Returns 0.
		/// </summary>
		int AppendCreditCard(TextBuffer buffer)
		{
			int result=0;
			TextBuffer element = new TextBuffer();
			TextBuffer cardNs = new TextBuffer();
			TextBuffer definitionsNs = new TextBuffer();
			// For type 7 the card sits directly in the verification parameters and uses the
			// parameters namespace; for every other type it sits inside CreditCardTransaction and
			// uses the transaction-definitions namespace.
			bool skip = !(GetTransactionType() == 7);
			if (!skip)
			{
				cardNs.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
			}
			else
			{
				cardNs.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions.CreditCardTransactionDefinitions");
			}
			definitionsNs.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
			buffer.Append("<CreditCard xmlns=\"");
			buffer.Append(cardNs.GetText());
			buffer.Append("\">");
			element.Clear();
			// These fields build the BillingAddress group, which is omitted when none of them
			// produced markup.
			base.Encoder.WriteElement(element, this.GetFieldName(16), GetFieldValue(16));
			base.Encoder.WriteElement(element, this.GetFieldName(17), GetFieldValue(17));
			base.Encoder.WriteElement(element, this.GetFieldName(18), GetFieldValue(18));
			base.Encoder.WriteElement(element, this.GetFieldName(21), GetFieldValue(21));
			base.Encoder.WriteElement(element, this.GetFieldName(20), GetFieldValue(20));
			base.Encoder.WriteElement(element, this.GetFieldName(19), GetFieldValue(19));
			AppendXmlElement(buffer, "BillingAddress", element.GetText(), definitionsNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(4), SecurityElement.Escape(GetFieldValue(4)), definitionsNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(8), SecurityElement.Escape(GetFieldValue(8)), definitionsNs.GetText());
			element.Clear();
			// The Email wrapper is written only when field 22 has text, so no empty Email element
			// is produced.
			skip = base.LengthOf(GetFieldValue(22)) <= 0;
			if (!skip)
			{
				element.Append("<Email>");
				base.Encoder.WriteElement(element, this.GetFieldName(22), GetFieldValue(22));
				element.Append("</Email>");
			}
			base.Encoder.WriteElement(element, this.GetFieldName(24), GetFieldValue(24));
			base.Encoder.WriteElement(element, this.GetFieldName(14), GetFieldValue(14));
			base.Encoder.WriteElement(element, this.GetFieldName(15), GetFieldValue(15));
			base.Encoder.WriteElement(element, this.GetFieldName(23), GetFieldValue(23));
			AppendXmlElement(buffer, "Cardholder", element.GetText(), definitionsNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(2), SecurityElement.Escape(GetFieldValue(2)), definitionsNs.GetText());
			// The expiry value comes from FormatExpirationDate(3), not from the raw field value.
			AppendXmlElement(buffer, this.GetFieldName(3), SecurityElement.Escape(FormatExpirationDate(3)), definitionsNs.GetText());
			AppendXmlElement(buffer, this.GetFieldName(7), SecurityElement.Escape(GetFieldValue(7)), definitionsNs.GetText());
			element.Clear();
			// These fields build the ShippingAddress group, omitted when empty, like the billing
			// group.
			base.Encoder.WriteElement(element, this.GetFieldName(27), GetFieldValue(27));
			base.Encoder.WriteElement(element, this.GetFieldName(28), GetFieldValue(28));
			base.Encoder.WriteElement(element, this.GetFieldName(29), GetFieldValue(29));
			base.Encoder.WriteElement(element, this.GetFieldName(32), GetFieldValue(32));
			base.Encoder.WriteElement(element, this.GetFieldName(31), GetFieldValue(31));
			base.Encoder.WriteElement(element, this.GetFieldName(30), GetFieldValue(30));
			AppendXmlElement(buffer, "ShippingAddress", element.GetText(), definitionsNs.GetText());
			// Fields 5, 6, 9 and 10 go through the encoder straight into the card buffer, without
			// the namespace helper, after the shipping group.
			base.Encoder.WriteElement(buffer, this.GetFieldName(5), GetFieldValue(5));
			base.Encoder.WriteElement(buffer, this.GetFieldName(6), GetFieldValue(6));
			base.Encoder.WriteElement(buffer, this.GetFieldName(9), GetFieldValue(9));
			base.Encoder.WriteElement(buffer, this.GetFieldName(10), GetFieldValue(10));
			buffer.Append("</CreditCard>");
			return result;
		}
		/// <summary>
		/// Writes a TerminalIdentifier element from the location, merchant and terminal codes. If
		/// all three are empty the wrapper is omitted. Returns 0.
		/// </summary>
		int AppendTerminalIdentifier(TextBuffer buffer)
		{
			int result=0;
			TextBuffer terminal = new TextBuffer();
			TextBuffer definitionsNs = new TextBuffer();
			definitionsNs.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
			terminal.Clear();
			AppendXmlElement(terminal, "LocationCode", SecurityElement.Escape(GetPaymentWorkSuiteLocationCode()), definitionsNs.GetText());
			AppendXmlElement(terminal, "MerchantCode", SecurityElement.Escape(GetPaymentWorkSuiteMerchantCode()), definitionsNs.GetText());
			AppendXmlElement(terminal, "TerminalCode", SecurityElement.Escape(GetTerminalId()), definitionsNs.GetText());
			AppendXmlElement(buffer, "TerminalIdentifier", terminal.GetText(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardTransactionParameters");
			return result;
		}
		/// <summary>
		/// Prepares and sends a follow-up request on an existing transaction. It clears the data
		/// that each transaction type must not resend, adds a posture field for types 5 and 2, and
		/// parses the reply into name/value pairs. For types 5 and 2 it also sets the approval flag
		/// from the reply. Returns 0.
		/// </summary>
		protected internal int UpdateTransaction()
		{
			int result=0;
			TextBuffer reply;
			int separator;
			// Type 5 clears card, billing, level 2 and amount; type 2 clears card, billing and
			// level 2; type 4 clears card and billing; type 6 clears only the card; any other type
			// clears nothing.
			bool skip = !(GetTransactionType() == 5);
			if (!skip)
			{
				CardData.Clear();
				BillingAddressData.ClearFields();
				this.SetLevel2Aggregate("");
				this.SetTransactionAmount("");
			}
			else
			{
				skip = !(GetTransactionType() == 2);
				if (!skip)
				{
					CardData.Clear();
					BillingAddressData.ClearFields();
					this.SetLevel2Aggregate("");
					// For type 2, when the update-amount setting is on, the amount is kept and
					// operation name 2 becomes UPDATE-AMOUNT; when it is off, the amount is
					// cleared.
					skip = !GetPayJunctionUpdateAmount();
					if (!skip) OperationNames.SetItem(2, "UPDATE-AMOUNT");
					else this.SetTransactionAmount("");
				}
				else
				{
					skip = !(GetTransactionType() == 4);
					if (!skip)
					{
						CardData.Clear();
						BillingAddressData.ClearFields();
					}
					else
					{
						skip = !(GetTransactionType() == 6);
						if (!skip)
						{
							CardData.Clear();
						}
					}
				}
			}
			AddRequestFields(false);
			// dc_posture is sent for type 5 as "void", and for type 2 as "capture" only when the
			// update-amount setting is off.
			skip = GetTransactionType() != 5 && (GetTransactionType() != 2 || GetPayJunctionUpdateAmount());
			if (!skip)
			{
				AddFormField("dc_posture", GetTransactionType() == 5 ? "void" : "capture");
			}
			OperationNames.SetItem(2, "UPDATE");
			ExecuteOrSend();
			reply = new TextBuffer();
			reply.Set(response.GetData());
			// Only the text before the first "----" is parsed, so a reply "x----y" is read as "x";
			// without the marker the whole reply is parsed.
			separator = reply.IndexOf("----");
			skip = separator < 0;
			if (!skip) reply.Slice(0, separator);
			AddNameValue(reply.GetText());
			skip = GetTransactionType() != 5 && !(GetTransactionType() == 2);
			if (!skip)
			{
				try
				{
					// For types 5 and 2, the request counts as approved only when dc_query_status
					// compares equal to "true" and the response code is empty. If reading the
					// property throws CodedException, the exception is swallowed and the approval
					// state is left as it was.
					skip = CompareText(GetProperty("dc_query_status"), "true") != 0 || response.Code.GetLength() != 0;
					if (!skip) response.SetApproved(true);
					else response.SetApproved(false);
				}
				catch (CodedException)
				{
				}
			}
			return result;
		}
		/// <summary>
		/// Sends an XMLRequest document of card fields, optional billing and shipping blocks, every
		/// extra field, and optional issue number and start date. When the flag checked first is
		/// set, it returns the result of the XML-RPC sender instead. Returns 0.
		/// </summary>
		protected internal int SendXmlRequest()
		{
			int result=0;
			TextBuffer request, billing, shipping;
			int i;
			TextBuffer startDate;
			bool skip = !GetPayPointFreedomAPI();
			if (!skip) return SendXmlRpcRequest();
			request = new TextBuffer();
			billing = new TextBuffer();
			shipping = new TextBuffer();
			request.Append("<XMLRequest>");
			base.Encoder.WriteElement(request, this.GetFieldName(0), GetFieldValue(0));
			base.Encoder.WriteElement(request, this.GetFieldName(1), GetFieldValue(1));
			base.Encoder.WriteElement(request, this.GetFieldName(38), GetFieldValue(38));
			base.Encoder.WriteElement(request, this.GetFieldName(36), GetFieldValue(36));
			base.Encoder.WriteElement(request, this.GetFieldName(4), GetFieldValue(4));
			// The expiry is written through FormatExpirationDate(2) rather than as the raw field
			// value.
			base.Encoder.WriteElement(request, this.GetFieldName(2), FormatExpirationDate(2));
			base.Encoder.WriteElement(request, this.GetFieldName(7), GetFieldValue(7));
			base.Encoder.WriteElement(request, this.GetFieldName(5), GetFieldValue(5));
			base.Encoder.WriteElement(request, this.GetFieldName(8), GetFieldValue(8));
			base.Encoder.WriteElement(request, this.GetFieldName(37), GetFieldValue(37));
			base.Encoder.WriteElement(billing, this.GetFieldName(14), GetFieldValue(14));
			base.Encoder.WriteElement(billing, this.GetFieldName(16), GetFieldValue(16));
			base.Encoder.WriteElement(billing, this.GetFieldName(17), GetFieldValue(17));
			base.Encoder.WriteElement(billing, this.GetFieldName(18), GetFieldValue(18));
			base.Encoder.WriteElement(billing, this.GetFieldName(19), GetFieldValue(19));
			base.Encoder.WriteElement(billing, this.GetFieldName(21), GetFieldValue(21));
			base.Encoder.WriteElement(billing, this.GetFieldName(20), GetFieldValue(20));
			base.Encoder.WriteElement(billing, this.GetFieldName(23), GetFieldValue(23));
			base.Encoder.WriteElement(billing, this.GetFieldName(24), GetFieldValue(24));
			// The billing block, like the shipping block below, is added only when at least one of
			// its elements produced text.
			skip = billing.GetLength() <= 0;
			if (!skip)
			{
				request.Append("<billing class='com.secpay.seccard.Address'>");
				request.Append(billing.GetText());
				request.Append("</billing>");
			}
			base.Encoder.WriteElement(shipping, this.GetFieldName(25), GetFieldValue(25));
			base.Encoder.WriteElement(shipping, this.GetFieldName(27), GetFieldValue(27));
			base.Encoder.WriteElement(shipping, this.GetFieldName(28), GetFieldValue(28));
			base.Encoder.WriteElement(shipping, this.GetFieldName(29), GetFieldValue(29));
			base.Encoder.WriteElement(shipping, this.GetFieldName(30), GetFieldValue(30));
			base.Encoder.WriteElement(shipping, this.GetFieldName(32), GetFieldValue(32));
			base.Encoder.WriteElement(shipping, this.GetFieldName(31), GetFieldValue(31));
			base.Encoder.WriteElement(shipping, this.GetFieldName(34), GetFieldValue(34));
			skip = shipping.GetLength() <= 0;
			if (!skip)
			{
				request.Append("<shipping class='com.secpay.seccard.Address'>");
				request.Append(shipping.GetText());
				request.Append("</shipping>");
			}
			i = 0;
			// All extra fields are written as elements in list order, after billing and shipping.
			while (i < GetExtraFieldCount())
			{
				base.Encoder.WriteElement(request, this.GetExtraFieldName(i), GetExtraFieldValue(i));
				i++;
			}
			skip = base.LengthOf(GetCardIssueNumber()) <= 0;
			if (!skip) base.Encoder.WriteElement(request, "issue", GetCardIssueNumber());
			// The start date is written when either month or year is present; month "04" and year
			// "21" give "04/21".
			skip = base.LengthOf(GetCardStartMonth()) <= 0 && !(base.LengthOf(GetCardStartYear()) > 0);
			if (!skip)
			{
				startDate = new TextBuffer();
				startDate.Clear();
				startDate.Set(GetCardStartMonth());
				startDate.Append("/");
				startDate.Append(GetCardStartYear());
				base.Encoder.WriteElement(request, "start_date", startDate.GetText());
			}
			request.Append("</XMLRequest>");
			SetRequestBody(request.GetBytes());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}
		/// <summary>
		/// Sends an XML-RPC methodCall named by field 35. Parameters are positional: two credential
		/// values always come first, then a type-dependent list. The text at
		/// /methodResponse/params/param/value of the reply is parsed as name/value pairs. Returns
		/// 0; types 2, 3 and 5 throw error 593 when remote_pswd is missing.
		/// </summary>
		protected internal int SendXmlRpcRequest()
		{
			int result=0;
			TextBuffer request = new TextBuffer();
			TextBuffer value = new TextBuffer();
			request.Append("<?xml version=\"1.0\"?>\r\n");
			request.Append("<methodCall>\r\n");
			request.Append("<methodName>");
			request.Append(GetFieldValue(35));
			request.Append("</methodName>\r\n");
			request.Append("<params>\r\n");
			AppendParam(request, GetFieldValue(0));
			AppendParam(request, GetFieldValue(1));
			int item;
			MarkupParser parser;
			// Types 1 and 0 send a fixed sequence of parameters. Because XML-RPC parameters are
			// positional, every one is appended even when empty, and their order must stay as
			// written.
			bool skip = GetTransactionType() != 1 && GetTransactionType() != 0;
			if (!skip)
			{
				AppendParam(request, GetFieldValue(38));
				AppendParam(request, base.FindExtraFieldValue("ip"));
				AppendParam(request, GetFieldValue(7));
				AppendParam(request, GetFieldValue(4));
				AppendParam(request, GetFieldValue(36));
				AppendParam(request, FormatExpirationDate(2));
				AppendParam(request, GetCardIssueNumber());
				// Month and year are joined without a separator, then the buffer is cleared and
				// reused for the line-item parameter.
				value.Set(GetCardStartMonth());
				value.Append(GetCardStartYear());
				AppendParam(request, value.GetText());
				value.Clear();
				skip = base.LengthOf(this.GetLevel3Aggregate()) <= 0;
				if (!skip)
				{
					lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());
					item = 0;
					while (item < lineItems.GetLineItemCount())
					{
						// Items are separated by ";", each written as "prod=<field
						// 2>,item_amount=<field 9>x<field 0>". Two items give
						// "prod=A,item_amount=2.50x3;prod=B,item_amount=1.00x1".
						skip = value.GetLength() <= 0;
						if (!skip) value.Append(";");
						value.Append("prod=");
						value.Append(this.GetLevel3FieldValue(item, 2));
						value.Append(",item_amount=");
						value.Append(this.GetLevel3FieldValue(item, 9));
						value.Append("x");
						value.Append(this.GetLevel3FieldValue(item, 0));
						item++;
					}
				}
				AppendParam(request, value.GetText());
				value.Clear();
				// Each of the next groups is one comma-separated key=value parameter; empty values
				// are dropped by AppendKeyValue, and an empty group still goes out as an empty
				// parameter.
				AppendKeyValue(value, this.GetFieldName(25), GetFieldValue(25));
				AppendKeyValue(value, this.GetFieldName(27), GetFieldValue(27));
				AppendKeyValue(value, this.GetFieldName(28), GetFieldValue(28));
				AppendKeyValue(value, this.GetFieldName(29), GetFieldValue(29));
				AppendKeyValue(value, this.GetFieldName(30), GetFieldValue(30));
				AppendKeyValue(value, this.GetFieldName(31), GetFieldValue(31));
				AppendKeyValue(value, this.GetFieldName(34), GetFieldValue(34));
				AppendKeyValue(value, this.GetFieldName(33), GetFieldValue(33));
				AppendParam(request, value.GetText());
				value.Clear();
				AppendKeyValue(value, this.GetFieldName(14), GetFieldValue(14));
				AppendKeyValue(value, this.GetFieldName(16), GetFieldValue(16));
				AppendKeyValue(value, this.GetFieldName(17), GetFieldValue(17));
				AppendKeyValue(value, this.GetFieldName(18), GetFieldValue(18));
				AppendKeyValue(value, this.GetFieldName(19), GetFieldValue(19));
				AppendKeyValue(value, this.GetFieldName(20), GetFieldValue(20));
				AppendKeyValue(value, this.GetFieldName(23), GetFieldValue(23));
				AppendKeyValue(value, this.GetFieldName(24), GetFieldValue(24));
				AppendKeyValue(value, this.GetFieldName(22), GetFieldValue(22));
				AppendParam(request, value.GetText());
				value.Clear();
				AppendKeyValue(value, "test_status", base.FindExtraFieldValue("test_status"));
				AppendKeyValue(value, "dups", base.FindExtraFieldValue("dups"));
				AppendKeyValue(value, this.GetFieldName(8), GetFieldValue(8));
				AppendKeyValue(value, this.GetFieldName(5), GetFieldValue(5));
				AppendKeyValue(value, this.GetFieldName(37), GetFieldValue(37));
				skip = !(GetTransactionType() == 1);
				// Only type 1 adds deferred=true to the options parameter; type 0 leaves it out.
				if (!skip) AppendKeyValue(value, "deferred", "true");
				AppendParam(request, value.GetText());
			}
			else
			{
				// Types 2, 3 and 5 send field 42, an amount, the remote password and field 38.
				// Type 5 sends "-1" in place of field 36 and an empty last parameter. Any other
				// type sends only the two credential parameters.
				skip = GetTransactionType() != 2 && GetTransactionType() != 3 && !(GetTransactionType() == 5);
				if (!skip)
				{
					// The remote_pswd extra field is required here; when it is empty, error 593 is
					// thrown before any request is sent.
					skip = !(base.LengthOf(base.FindExtraFieldValue("remote_pswd")) == 0);
					if (!skip) throw new CodedException(593, "You must set 'remote_pswd' SpecialField for this transaction type.");
					AppendParam(request, GetFieldValue(42));
					AppendParam(request, GetTransactionType() == 5 ? "-1" : GetFieldValue(36));
					AppendParam(request, base.FindExtraFieldValue("remote_pswd"));
					AppendParam(request, GetTransactionType() == 5 ? "" : GetFieldValue(38));
				}
			}
			request.Append("</params>\r\n");
			request.Append("</methodCall>");
			SetRequestBody(request.GetBytes());
			ExecuteRequest();
			parser = new MarkupParser(null, new object()
			);
			// The parser is restarted and set to build a tree before the reply is written into it,
			// so ValidatePath can locate the value node.
			parser.Restart();
			parser.SetBuildTree(true);
			parser.WriteString(response.GetData());
			parser.ValidatePath("/methodResponse/params/param/value");
			AddNameValue(parser.GetCurrentValue());
			return result;
		}
		/// <summary>
		/// Appends key=value to a comma-separated list and returns 0. An empty value adds nothing,
		/// not even a comma; a comma precedes every pair but the first, so "a" = "1" then "b" = "2"
		/// gives "a=1,b=2".
		/// </summary>
		int AppendKeyValue(TextBuffer buffer, string key, string value)
		{
			int result=0;
			bool skip = !(base.LengthOf(value) == 0);
			if (!skip) return 0;
			skip = buffer.GetLength() <= 0;
			if (!skip) buffer.Append(",");
			buffer.Append(key);
			buffer.Append("=");
			buffer.Append(value);
			return result;
		}
		/// <summary>
		/// Appends one string parameter, with the value XML-escaped. Unlike the other helpers, it
		/// writes the element even for an empty value, which keeps later positional parameters in
		/// place.
		/// </summary>
		int AppendParam(TextBuffer buffer, string value)
		{
			int result=0;
			buffer.Append("<param>\r\n");
			buffer.Append("<value><string>");
			buffer.Append(SecurityElement.Escape(value));
			buffer.Append("</string></value>\r\n");
			buffer.Append("</param>\r\n");
			return result;
		}
		/// <summary>
		/// Builds a single PARMLIST form field of NAME~value| pairs and sends it. In purchase-card
		/// mode it writes level 2 and level 3 data; otherwise it writes a ProcessTranx request with
		/// type-dependent card, address and reference fields. Every list ends with INTEGRATORID
		/// when a developer id is set. Returns 0 after parsing the reply and setting the approval
		/// flag.
		/// </summary>
		protected internal int SendParmListRequest()
		{
			int result=0;
			TextBuffer parameters = new TextBuffer();
			AppendTildeField(parameters, this.GetFieldName(0), GetFieldValue(0));
			AppendTildeField(parameters, this.GetFieldName(1), GetFieldValue(1));
			AppendTildeField(parameters, "TERMS", "Y");
			AppendTildeField(parameters, this.GetFieldName(44), GetFieldValue(44));
			int i, item;
			TextBuffer lineItem;
			int field;
			ValueList names, values;
			bool skip = !addingPurchaseCardData;
			if (!skip)
			{
				// Card types 1 and 7 select the Level3Visa method and type 2 selects Level3MCRD;
				// any other card type throws error 593 before anything is sent.
				skip = CardData.GetCardType() != 1 && !(CardData.GetCardType() == 7);
				if (!skip)
				{
					AppendTildeField(parameters, "METHOD", "Level3Visa");
				}
				else
				{
					skip = !(CardData.GetCardType() == 2);
					if (!skip)
					{
						AppendTildeField(parameters, "METHOD", "Level3MCRD");
					}
					else throw new CodedException(593, "Level3 transactions are only applicable to Visa and MasterCard card types for the PayTrace gateway.");
				}
				AppendTildeField(parameters, this.GetFieldName(42), GetFieldValue(42));
				AppendTildeField(parameters, this.GetFieldName(40), GetFieldValue(40));
				AppendTildeField(parameters, this.GetFieldName(31), GetFieldValue(31));
				AppendTildeField(parameters, this.GetFieldName(32), GetFieldValue(32));
				// Level 2 values, followed by every level 2 special field in order, are appended
				// only when a level 2 aggregate is set.
				skip = base.LengthOf(this.GetLevel2Aggregate()) <= 0;
				if (!skip)
				{
					level2Data.ReadXml(this.GetLevel2Aggregate());
					AppendTildeField(parameters, GetLevel2FieldName(0), GetLevel2FieldValue(0));
					AppendTildeField(parameters, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					AppendTildeField(parameters, GetLevel2FieldName(3), GetLevel2FieldValue(3));
					AppendTildeField(parameters, GetLevel2FieldName(5), GetLevel2FieldValue(5));
					AppendTildeField(parameters, GetLevel2FieldName(6), GetLevel2FieldValue(6));
					i = 0;
					while (i < level2Data.GetSpecialCount())
					{
						AppendTildeField(parameters, level2Data.GetSpecialName(i), level2Data.GetSpecialValue(i));
						i++;
					}
				}
				skip = base.LengthOf(this.GetLevel3Aggregate()) <= 0;
				if (!skip)
				{
					lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());
					item = 0;
					while (item < lineItems.GetLineItemCount())
					{
						// Each line item becomes one LINEITEM value of name=value+ pairs: every
						// mapped level 3 field first, then the item's special fields. For example,
						// "LINEITEM~A=1+B=2+|".
						lineItem = new TextBuffer();
						field = 0;
						while (field < base.LineItemFieldMap.GetCount())
						{
							AppendEqualsField(lineItem, GetLevel3FieldName(field), this.GetLevel3FieldValue(item, field));
							field++;
						}
						names = new ValueList();
						values = new ValueList();
						lineItems.FilterSpecialFields(item, names, values);
						i = 0;
						while (i < names.GetCount())
						{
							AppendEqualsField(lineItem, names.GetItemText(i), values.GetItemText(i));
							i++;
						}
						AppendTildeField(parameters, "LINEITEM", lineItem.GetText());
						item++;
					}
				}
			}
			else
			{
				AppendTildeField(parameters, "METHOD", "ProcessTranx");
				AppendTildeField(parameters, this.GetFieldName(35), GetFieldValue(35));
				// Card and address fields are sent for types 0, 1, 4, 3 and 6. Field 43 receives
				// the level 2 flag only when IsLevel2 is true; otherwise it is empty and left out.
				skip = GetTransactionType() != 0 && GetTransactionType() != 1 && GetTransactionType() != 4 && GetTransactionType() != 3 && !(GetTransactionType() == 6);
				if (!skip)
				{
					AppendTildeField(parameters, this.GetFieldName(4), GetFieldValue(4));
					AppendTildeField(parameters, this.GetFieldName(2), GetFieldValue(2));
					AppendTildeField(parameters, this.GetFieldName(3), GetFieldValue(3));
					AppendTildeField(parameters, this.GetFieldName(5), GetFieldValue(5));
					AppendTildeField(parameters, this.GetFieldName(7), GetFieldValue(7));
					AppendTildeField(parameters, this.GetFieldName(9), GetFieldValue(9));
					AppendTildeField(parameters, this.GetFieldName(10), GetFieldValue(10));
					AppendTildeField(parameters, this.GetFieldName(36), GetFieldValue(36));
					AppendTildeField(parameters, this.GetFieldName(39), GetFieldValue(39));
					AppendTildeField(parameters, this.GetFieldName(40), GetFieldValue(40));
					AppendTildeField(parameters, this.GetFieldName(43), IsLevel2() ? this.BuildLevel2Flag(true) : "");
					AppendTildeField(parameters, this.GetFieldName(16), GetFieldValue(16));
					AppendTildeField(parameters, this.GetFieldName(17), GetFieldValue(17));
					AppendTildeField(parameters, this.GetFieldName(18), GetFieldValue(18));
					AppendTildeField(parameters, this.GetFieldName(19), GetFieldValue(19));
					AppendTildeField(parameters, this.GetFieldName(20), GetFieldValue(20));
					AppendTildeField(parameters, this.GetFieldName(21), GetFieldValue(21));
					AppendTildeField(parameters, this.GetFieldName(22), GetFieldValue(22));
					AppendTildeField(parameters, this.GetFieldName(25), GetFieldValue(25));
					AppendTildeField(parameters, this.GetFieldName(27), GetFieldValue(27));
					AppendTildeField(parameters, this.GetFieldName(28), GetFieldValue(28));
					AppendTildeField(parameters, this.GetFieldName(29), GetFieldValue(29));
					AppendTildeField(parameters, this.GetFieldName(30), GetFieldValue(30));
					AppendTildeField(parameters, this.GetFieldName(31), GetFieldValue(31));
					AppendTildeField(parameters, this.GetFieldName(32), GetFieldValue(32));
				}
				// Field 42 is added for types 3, 2 and 5, field 41 for type 6, and field 36 for
				// type 2, which does not get field 36 from the card block above.
				skip = GetTransactionType() != 3 && GetTransactionType() != 2 && !(GetTransactionType() == 5);
				if (!skip)
				{
					AppendTildeField(parameters, this.GetFieldName(42), GetFieldValue(42));
				}
				skip = !(GetTransactionType() == 6);
				if (!skip)
				{
					AppendTildeField(parameters, this.GetFieldName(41), GetFieldValue(41));
				}
				skip = !(GetTransactionType() == 2);
				if (!skip)
				{
					AppendTildeField(parameters, this.GetFieldName(36), GetFieldValue(36));
				}
				i = 0;
				// Extra fields are appended last in the ProcessTranx branch only; purchase-card
				// mode does not send them.
				while (i < GetExtraFieldCount())
				{
					AppendTildeField(parameters, this.GetExtraFieldName(i), GetExtraFieldValue(i));
					i++;
				}
			}
			AppendTildeField(parameters, "INTEGRATORID", GetDeveloperId());
			// The whole list travels as one form field, so the tilde and pipe separators inside it
			// are what the reply parsing pairs with.
			AddFormField("PARMLIST", parameters.GetText());
			ExecuteOrSend();
			ParseResponse(response.GetData());
			this.SetApprovedFlag();
			return result;
		}
		/// <summary>
		/// Appends name~value| and returns 0; an empty value adds nothing. Every pair, including
		/// the last, ends with "|", so "A" = "1" then "B" = "2" gives "A~1|B~2|".
		/// </summary>
		int AppendTildeField(TextBuffer buffer, string name, string value)
		{
			int result=0;
			if (base.LengthOf(value) == 0) return 0;
			buffer.Append(name);
			buffer.Append("~");
			buffer.Append(value);
			buffer.Append("|");
			return result;
		}
		/// <summary>
		/// Appends name=value+ for one line-item field and returns 0; an empty value adds nothing.
		/// Every pair ends with "+", so "A" = "1" then "B" = "2" gives "A=1+B=2+".
		/// </summary>
		int AppendEqualsField(TextBuffer buffer, string name, string value)
		{
			int result=0;
			if (base.LengthOf(value) == 0) return 0;
			buffer.Append(name);
			buffer.Append("=");
			buffer.Append(value);
			buffer.Append("+");
			return result;
		}
	}
}
