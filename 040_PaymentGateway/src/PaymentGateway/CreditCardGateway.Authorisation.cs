/*
 * Builds and sends card requests for several request formats, then maps each reply into the shared
 * response object. SendAuthorisation, ProcessStatusResponse, ProcessCsvResponse and
 * ProcessLineResponse all follow the same order: AddRequestFields adds the common fields, then any
 * method-specific fields are added, ExecuteOrSend sends the request, and the response data is
 * parsed as name=value pairs, comma-separated values or the first line only. SendPaymentXml builds
 * a whole XML document by hand, posts it with ExecuteRequest and walks the reply tree.
 * SessionState holds a parameter list and four field bags, which a new instance empties through
 * Reset.
 */
namespace PaymentGateway {
	internal partial class CreditCardGateway : GatewayFieldConfigurator {

		/// <summary>
		/// Adds the fields in a fixed order: type-specific clearing, common fields, retail fields,
		/// level 2, level 3 lines and the optional request hash. It then sends, parses the
		/// name=value reply and verifies the reply hash. It returns 0; a failed check surfaces as a
		/// CodedException (519 or 593).
		/// </summary>
		protected internal int SendAuthorisation() {
			int r_value = 0;
			TextBuffer lsm_s_clean = new TextBuffer();
			int lsm_i_i, lsm_i_j;
			TextBuffer lsm_s_seed;
			DateValue lsm_obj_date;
			HashBuilder lsm_obj_HashData;
			TextBuffer lsm_s_sendData;
			StringTokenizer lsm_obj_responseData;

			if (allowPartialAuth)
				AddFormField("UMallowPartialAuth", "Yes");

			// Type 3 clears the card data and type 5 blanks the amount before any request fields
			// are built.
			if (GetTransactionType() == 3)
				CardData.Clear();
			else if (GetTransactionType() == 5)
				this.SetTransactionAmount("");

			AddRequestFields(false);

			if (isRetail) {
				AddFormField("UMcardpresent", "true");

				if (base.LengthOf(GetTerminalType()) > 0)
					AddFormField("UMtermtype", GetTerminalType());

				if (CardData.GetEntryDataSource() == 6)
					AddFormField("UMcontactless", "yes");

				// UMdukpt is field 11 followed directly by field 12, with no separator, so "AB"
				// and "CD" give "ABCD". The field is left out unless both values are non-empty.
				if (base.LengthOf(GetFieldValue(12)) > 0 && base.LengthOf(GetFieldValue(11)) > 0) {
					lsm_s_clean.Clear();
					lsm_s_clean.Set(GetFieldValue(11));
					lsm_s_clean.Append(GetFieldValue(12));
					AddFormField("UMdukpt", lsm_s_clean.GetText());
				}
			}

			AddLevel2Fields(false);

			// Each non-empty line-item value becomes a field named "UMline", then the 1-based item
			// number, then the level 3 field name. Item index 0 with field name "sku" gives
			// "UMline1sku"; empty values add nothing.
			if (level3Aggregate.GetLength() > 0) {
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());

				for (lsm_i_i = 0; lsm_i_i < lineItems.GetLineItemCount(); lsm_i_i++) {
					for (lsm_i_j = 0; lsm_i_j < base.LineItemFieldMap.GetCount(); lsm_i_j++) {
						if (base.LengthOf(this.GetLevel3FieldValue(lsm_i_i, lsm_i_j)) > 0) {
							lsm_s_clean.Clear();
							lsm_s_clean.Set("UMline");
							lsm_s_clean.Append(lsm_i_i + 1);
							lsm_s_clean.Append(GetLevel3FieldName(lsm_i_j));
							AddFormField(lsm_s_clean.GetText(), this.GetLevel3FieldValue(lsm_i_i, lsm_i_j));
						}
					}
				}
			}

			// The seed is the current date-time formatted with an empty pattern. The hash input is
			// field 35, secret, amount, invoice and seed, joined by ':'. It is hashed with MD5,
			// hex-encoded and sent as "m/" + seed + "/" + hex + "/y".
			if (base.LengthOf(GetHashSecret()) > 0) {
				lsm_s_seed = new TextBuffer();
				lsm_obj_date = new DateValue();

				lsm_obj_date.GetDateTime();
				lsm_s_seed.Set(lsm_obj_date.Format(""));

				lsm_obj_HashData = new HashBuilder();
				lsm_obj_HashData.SetText(GetFieldValue(35));
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(GetHashSecret());
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(this.GetTransactionAmount());
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(GetInvoiceNumber());
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(lsm_s_seed.GetText());
				lsm_obj_HashData.ComputeMd5();
				lsm_obj_HashData.EncodeHex();

				lsm_s_clean.Clear();
				lsm_s_clean.Set("m/");
				lsm_s_clean.Append(lsm_s_seed.GetText());
				lsm_s_clean.Append("/");
				lsm_s_clean.Append(lsm_obj_HashData.GetText());
				lsm_s_clean.Append("/y");

				AddFormField("UMhash", lsm_s_clean.GetText());
			}

			// The reply-hash check below reads UMresponseHash, UMresult and the transaction id, so
			// it runs only after this parsing.
			ExecuteOrSend();
			AddNameValue(response.GetData());

			response.WriteFields();

			lsm_s_sendData = new TextBuffer();
			lsm_s_sendData.Clear();
			lsm_s_sendData.Set(GetProperty("UMresponseHash"));

			// The check runs only when a secret is set and the reply carried a non-empty
			// UMresponseHash. The trimmed value is split on '/' into three tokens, read in order:
			// algorithm, seed and expected digest.
			if (base.LengthOf(GetHashSecret()) > 0 && lsm_s_sendData.GetLength() > 0) {
				lsm_obj_HashData = new HashBuilder();

				lsm_s_sendData.Trim();
				lsm_obj_responseData = new StringTokenizer();
				lsm_obj_responseData.SetSource(lsm_s_sendData.GetText(), "/");
				// The first token chooses the algorithm. The second token, read while building the
				// input, is appended after secret:UMresult:transactionId:, so "m/123/abcd" hashes
				// "secret:result:id:123" and expects "abcd".
				lsm_s_clean.Set(lsm_obj_responseData.NextToken());

				lsm_obj_HashData.SetText(GetHashSecret());
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(GetProperty("UMresult"));
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(response.GetTransactionId());
				lsm_obj_HashData.AppendText(":");
				lsm_obj_HashData.AppendText(lsm_obj_responseData.NextToken());

				// Only "m" (MD5) and "s" (SHA-1) are accepted, compared ordinally; any other first
				// token throws 519 before a digest is compared.
				if (CompareOrdinal(lsm_s_clean.GetText(), "m") == 0) {
					lsm_obj_HashData.ComputeMd5();
					lsm_obj_HashData.EncodeHex();
				} else if (CompareOrdinal(lsm_s_clean.GetText(), "s") == 0) {
					lsm_obj_HashData.ComputeSha1();
					lsm_obj_HashData.EncodeHex();
				} else throw new CodedException(519, "Invalid Response hash algorithm returned.");

				// The third token is compared ordinally, so a hex digest that differs only in
				// letter case still fails with 593.
				if (CompareOrdinal(lsm_obj_HashData.GetText(), lsm_obj_responseData.NextToken()) != 0)
					throw new CodedException(593, "Computed hash does not match the hash value returned in the response.");
			}

			return r_value;
		}

		/// <summary>
		/// Sends only the common request fields and parses the reply as name=value pairs; there is
		/// no hash or approval step. It returns 0.
		/// </summary>
		protected internal int ProcessStatusResponse() {
			int r_value = 0;

			AddRequestFields(false);
			ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();

			return r_value;
		}

		/// <summary>
		/// Parses the reply as comma-separated values instead of name=value pairs. It returns 0.
		/// </summary>
		protected internal int ProcessCsvResponse() {
			int r_value = 0;

			AddRequestFields(false);
			ExecuteOrSend();

			this.AddCharField(response.GetData(), ',', true);

			return r_value;
		}
		
		/// <summary>
		/// Builds the payment-service XML document. Types 0 and 1 produce a submit/order with card,
		/// address and shopper data; every other type produces an orderModification keyed by the
		/// invoice number. The document is posted as text/xml, the reply tree is read into response
		/// fields and the approved flag is set. It returns 0.
		/// </summary>
		protected internal int SendPaymentXml() {
			int r_value = 0;

			switch (GetTransactionType()) {
			case 2:
			case 3:
			case 5:
				if (base.LengthOf(GetOriginalTransactionId()) > 0)
					this.LengthOf(GetOriginalTransactionId());
				break;
			}

			TextBuffer post_data = new TextBuffer();
			post_data.Append("<?xml version=\"1.0\"?>\r\n");
			post_data.Append("<!DOCTYPE paymentService PUBLIC \"-//Bibit//DTD Bibit PaymentService v1//EN\" \r\n");
			post_data.Append("\"http://dtd.bibit.com/paymentService_v1.dtd\">\r\n");
			post_data.Append("<paymentService version=\"1.4\"");
			post_data.Append(" merchantCode=\"");
			// merchantCode falls back to the merchant login when no merchant code is set.
			post_data.Append(base.LengthOf(GetMerchantCode()) > 0 ? GetMerchantCode() : GetMerchantLogin());
			post_data.Append("\">\r\n");

			if (GetTransactionType() == 1 || GetTransactionType() == 0) {
				post_data.Append("<submit>\r\n");
				post_data.Append("<order");
				post_data.Append(" orderCode=\"");
				post_data.Append(GetInvoiceNumber());
				post_data.Append("\">\n");
				base.Encoder.WriteElement(post_data, "description", GetTransactionDesc());
				post_data.Append("\r\n");
				post_data.Append("<amount value=\"");
				post_data.Append(this.GetTransactionAmount());
				post_data.Append("\" currencyCode=\"");
				// An empty currency code becomes "USD" and an empty exponent becomes "2"; the
				// modification amount below uses the same defaults.
				post_data.Append(base.LengthOf(GetCurrencyCode()) == 0 ? "USD" : GetCurrencyCode());
				post_data.Append("\" exponent=\"");
				post_data.Append(base.LengthOf(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());
				post_data.Append("\"/>\r\n");		
				post_data.Append("<paymentDetails action=\"AUTHORISE\">\r\n");
				post_data.Append("<");
				// The card element's tag name is the value of field 8. It is opened here and
				// closed after the shipping block, so both tags use the same value.
				post_data.Append(GetFieldValue(8));
				post_data.Append(">\r\n");

				// A card that is not keyed sends its magnetic stripe text as-is inside cardSwipe,
				// with track="1" when the entry data source is 0 and "2" otherwise. A keyed card
				// sends number, expiry, holder name, optional start date, issue number and CVC.
				if (!CardData.IsKeyed()) {
					post_data.Append("\r\n<cardSwipe>\r\n");
					post_data.Append("  <track track=\"");
					if (CardData.GetEntryDataSource() == 0)
						post_data.Append("1");
					else
						post_data.Append("2");		
					post_data.Append("\"/>\r\n");
					post_data.Append(CardData.GetMagneticStripe());
					post_data.Append("</cardSwipe>\r\n");
				} else {
					base.Encoder.WriteElement(post_data, "cardNumber", GetFieldValue(4));
					post_data.Append("\r\n<expiryDate>\r\n");
					post_data.Append("  <date month=\"");
					post_data.Append(GetFieldValue(2));
					post_data.Append("\" year=\"");
					post_data.Append(FormatExpirationDate(3));
					post_data.Append("\"/>\r\n");
					post_data.Append("</expiryDate>\r\n");
					base.Encoder.WriteElement(post_data, "cardHolderName", GetFieldValue(7));

					// startDate is written only when both start month and start year are
					// non-empty.
					if (base.LengthOf(GetCardStartMonth()) > 0 && base.LengthOf(GetCardStartYear()) > 0) {
						post_data.Append("<startDate>\r\n");
						post_data.Append("  <date month=\"");
						post_data.Append(GetCardStartMonth());
						post_data.Append("\" year=\"");
						post_data.Append(GetCardStartYear());
						post_data.Append("\"/>\r\n</startDate>\r\n");
					}

					base.Encoder.WriteElement(post_data, "issueNumber", GetCardIssueNumber());
					base.Encoder.WriteElement(post_data, "cvc", GetFieldValue(5));
				}

				post_data.Append("\r\n<cardAddress>\r\n");
				post_data.Append("  <address>\r\n    ");
				base.Encoder.WriteElement(post_data, this.GetFieldName(14), GetFieldValue(14));
				base.Encoder.WriteElement(post_data, this.GetFieldName(15), GetFieldValue(15));
				base.Encoder.WriteElement(post_data, this.GetFieldName(16), GetFieldValue(16));
				base.Encoder.WriteElement(post_data, this.GetFieldName(17), GetFieldValue(17));
				base.Encoder.WriteElement(post_data, this.GetFieldName(20), GetFieldValue(20));
				base.Encoder.WriteElement(post_data, this.GetFieldName(18), GetFieldValue(18));
				base.Encoder.WriteElement(post_data, this.GetFieldName(19), GetFieldValue(19));
				base.Encoder.WriteElement(post_data, this.GetFieldName(21), GetFieldValue(21));
				base.Encoder.WriteElement(post_data, this.GetFieldName(23), GetFieldValue(23));
				post_data.Append("\r\n  </address>\r\n");
				post_data.Append("</cardAddress>\r\n");

				// The shipping elements go into their own buffer first, so the shippingAddress
				// wrapper is written only when that buffer ends up non-empty.
				TextBuffer sa_params = new TextBuffer();
				base.Encoder.WriteElement(sa_params, this.GetFieldName(25), GetFieldValue(25));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(26), GetFieldValue(26));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(27), GetFieldValue(27));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(28), GetFieldValue(28));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(31), GetFieldValue(31));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(29), GetFieldValue(29));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(30), GetFieldValue(30));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(32), GetFieldValue(32));
				base.Encoder.WriteElement(sa_params, this.GetFieldName(34), GetFieldValue(34));

				if (sa_params.GetLength() > 0) {
					post_data.Append("\r\n<shippingAddress>\r\n");
					post_data.Append("  <address>\r\n    ");
					post_data.Append(sa_params.GetText());
					post_data.Append("\r\n  </address>\r\n");
					post_data.Append("</shippingAddress>\r\n");
				}

				post_data.Append("</");
				post_data.Append(GetFieldValue(8));
				post_data.Append(">\r\n");
				
				if (base.LengthOf(GetWorldPayXMLSession()) > 0)
					post_data.Append(GetWorldPayXMLSession());

				post_data.Append("</paymentDetails>\r\n");

				if (base.LengthOf(GetFieldValue(22)) > 0) {
					post_data.Append("<shopper>\r\n  ");
					base.Encoder.WriteElement(post_data, this.GetFieldName(22), GetFieldValue(22));
					post_data.Append("\r\n</shopper>\r\n");
				}

				post_data.Append("</order>\r\n</submit>\r\n");
			} else {
				post_data.Append("<modify>\r\n<orderModification ");
				post_data.Append(" orderCode=\"");
				post_data.Append(GetInvoiceNumber());
				post_data.Append("\">\r\n");

				// Type 3 wraps the amount in refund and type 2 in capture, type 5 sends cancel,
				// and type 6 sends authorise with the auth code. Any other type leaves
				// orderModification empty.
				if (GetTransactionType() == 3 || GetTransactionType() == 2) {
					post_data.Append(GetTransactionType() == 3 ? "<refund>\r\n" : "<capture>\r\n");
					post_data.Append("<amount value=\"");
					post_data.Append(this.GetTransactionAmount());
					post_data.Append("\" currencyCode=\"");
					post_data.Append(base.LengthOf(GetCurrencyCode()) == 0 ? "USD" : GetCurrencyCode());
					post_data.Append("\" exponent=\"");
					post_data.Append(base.LengthOf(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());
					post_data.Append("\"/>\r\n");
					post_data.Append(GetTransactionType() == 3 ? "</refund>\r\n" : "</capture>\r\n");
				} else if (GetTransactionType() == 5) {
					post_data.Append("<cancel/>\r\n");
				} else if (GetTransactionType() == 6) {
					post_data.Append("<authorise authorisationCode=\"");
					post_data.Append(GetAuthCode());
					post_data.Append("\"/>\r\n");
				}

				post_data.Append("</orderModification>\r\n</modify>\r\n");
			}

			post_data.Append("</paymentService>\r\n");

			SetRequestBody(post_data.GetText());

			this.SetRequestContentType("text/xml");
			base.SetPassword(GetMerchantLogin());
			this.SetAuthUser(GetApplePayData());

			ExecuteRequest();

			MarkupParser lsm_obj_parser = new MarkupParser(null, new object());
			lsm_obj_parser.SetBuildTree(true);
			lsm_obj_parser.WriteString(response.GetData());

			// For types 0 and 1, an orderStatus error node puts its code attribute into field 9
			// and its text into field 10, and the whole reply then goes to AddPathSegment. For
			// types 2, 3, 5 and 6, a first child under ok sets field 0 to "ok" and field 6 to its
			// orderCode. When no node matches, nothing is set before SetApprovedFlag.
			switch (GetTransactionType()) {
			case 0:
			case 1:
				if (lsm_obj_parser.HasNode("/paymentService/reply/orderStatus/error")) {
					lsm_obj_parser.ValidatePath("/paymentService/reply/orderStatus/error");
					this.OnFieldParsed(9, lsm_obj_parser.GetAttributeValueByName("code"));
					this.OnFieldParsed(10, lsm_obj_parser.GetCurrentValue());
				}
				AddPathSegment(response.GetData());
				break;
			case 2:
			case 3:
			case 5:
			case 6:
				if (lsm_obj_parser.HasNode("/paymentService/reply/ok/[1]")) {
					lsm_obj_parser.ValidatePath("/paymentService/reply/ok/[1]");
					this.OnFieldParsed(0, "ok");
					this.OnFieldParsed(6, lsm_obj_parser.GetAttributeValueByName("orderCode"));
				}
				break;
			}

			this.SetApprovedFlag();

			return r_value;
		}

		/// <summary>
		/// Only the text before the first newline is parsed, so a body "X\nY" parses only "X"; a
		/// body with no newline is parsed whole. It returns 0.
		/// </summary>
		protected internal int ProcessLineResponse() {
			int r_value = 0;

			AddRequestFields(false);
			ExecuteOrSend();

			TextBuffer lsm_s_line = new TextBuffer();
			lsm_s_line.Set(response.GetData());
			int lsm_i_pos = lsm_s_line.IndexOf("\n");
			if (lsm_i_pos >= 0)
				lsm_s_line.Slice(0, lsm_i_pos);
			AddNameValue(lsm_s_line.GetText());
			
			return r_value;
		}
	}
	sealed internal partial class SessionState {
		/// <summary>
		/// Reset puts a new list in Parameters instead of clearing the old one, so a reference kept
		/// to the earlier list still holds its contents.
		/// </summary>
		public ObjectList Parameters = new ObjectList();
		public FieldBag Errors = new FieldBag();
		public FieldBag Warnings = new FieldBag();
		public FieldBag Cookies = new FieldBag();
		public FieldBag Extras = new FieldBag();

		internal SessionState() {
			Reset();
		}

		internal int Reset() {
			Parameters = new ObjectList();
			Parameters.Clear();
			Errors.Clear();
			Warnings.Clear();
			this.Cookies.Clear();
			Extras.Clear();
			return 0;
		}
	}
}
