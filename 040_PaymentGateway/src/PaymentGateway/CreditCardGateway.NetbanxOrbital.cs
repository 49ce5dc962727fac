/*
 * Builds credit-card requests in several wire formats from the numbered request fields, sends them
 * and passes each reply to a parser. Most methods follow one path: read the transaction type from
 * GetTransactionType, clear or rewrite values that type does not use, write either XML through
 * Encoder.WriteElement or name-value pairs through AddFormField, then call ExecuteRequest or
 * ExecuteOrSend and hand the response data to AddPathSegment, AddNameValue or an HTML scan.
 * BuildOrbitalRequest relies on AddPurchaseCardLevel2 and AddLevel3LineItems to expand the
 * level2Aggregate and level3Aggregate XML into elements. Several methods change shared state
 * (CardData, the amount, the gateway URL) before building, so step order matters. Every method
 * returns 0, and the errors raised here are CodedException.
 */
using System;
namespace PaymentGateway{
	internal partial class CreditCardGateway : GatewayFieldConfigurator{
		/// <summary>
		/// Produces a body of the form "txnMode=&lt;field 35&gt;&amp;txnRequest=&lt;xml&gt;", with
		/// the XML appended as it is. The root element depends on the transaction type: 0, 1 and 7
		/// get ccAuthRequestV1 with card, authentication, billing and shipping blocks, while 2 and
		/// 3 get ccPostAuthRequestV1 with field 42. The reply goes to AddPathSegment.
		/// </summary>
		protected internal int BuildNetbanxRequest(){
			int rt;
			rt = 0;
			TextBuffer request;
			TextBuffer rootName, namespaces, authentication, shipping;
			bool hasValue;
			// The account number and fields 0, 1 and 40 are checked before any buffer is built, so
			// a missing value throws CodedException 511 and nothing is sent.
			hasValue = !(this.LengthOf(this.GetNetbanxAccountNumber()) == 0);
			if(!hasValue)throw new CodedException(511, "Netbanx requires the NetBanxAccountNumber configuration setting to be specified.");
			hasValue = !(this.LengthOf(this.GetFieldValue(0)) == 0);
			if(!hasValue)throw new CodedException(511, "Netbanx requires the MerchantLogin property to be specified.");
			hasValue = !(this.LengthOf(this.GetFieldValue(1)) == 0);
			if(!hasValue)throw new CodedException(511, "Netbanx requires the MerchantPassword property to be specified.");
			hasValue = !(this.LengthOf(this.GetFieldValue(40)) == 0);
			if(!hasValue)throw new CodedException(511, "Netbanx requires the InvoiceNumber property to be specified.");
			request = new TextBuffer();
			request.Append("txnMode=");
			request.Append(this.GetFieldValue(35));
			request.Append("&txnRequest=");
			rootName = new TextBuffer();
			// hasValue is false only for types 0, 1 and 7, which select the authorization root.
			hasValue = this.GetTransactionType() != 0 && this.GetTransactionType() != 1 && !(this.GetTransactionType() == 7);
			if(!hasValue){
				rootName.Set("ccAuthRequestV1");
			}else{
				// Types 2 and 3 select the post-authorization root.
				hasValue = this.GetTransactionType() != 2 && !(this.GetTransactionType() == 3);
				if(!hasValue){
					rootName.Set("ccPostAuthRequestV1");
				}
			}
			namespaces = new TextBuffer();
			// The namespace declarations are copied into the opening tag only, and the closing tag
			// repeats rootName alone.
			namespaces.Set("xmlns=\"http://www.optimalpayments.com/creditcard/xmlschema/v1\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xsi:schemaLocation=\"http://www.optimalpayments.com/creditcard/xmlschema/v1\"");
			request.Append("<");
			request.Append(rootName.GetText());
			request.Append(" ");
			request.Append(namespaces.GetText());
			request.Append(">");
			request.Append("<merchantAccount>");
			this.Encoder.WriteElement(request, "accountNum", this.GetNetbanxAccountNumber());
			this.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0));
			this.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1));
			request.Append("</merchantAccount>");
			// Same type test as the root choice, so field 42 is written only inside a
			// ccPostAuthRequestV1 body.
			hasValue = this.GetTransactionType() != 2 && !(this.GetTransactionType() == 3);
			if(!hasValue){
				this.Encoder.WriteElement(request, this.GetFieldName(42), this.GetFieldValue(42));
			}
			// Fields 40 and 36 are written for every type, after merchantAccount and any field 42.
			this.Encoder.WriteElement(request, this.GetFieldName(40), this.GetFieldValue(40));
			this.Encoder.WriteElement(request, this.GetFieldName(36), this.GetFieldValue(36));
			// The card, authentication, billing and shipping blocks are written only for the
			// authorization types 0, 1 and 7.
			hasValue = this.GetTransactionType() != 0 && this.GetTransactionType() != 1 && !(this.GetTransactionType() == 7);
			if(!hasValue){
				request.Append("<card>");
				this.Encoder.WriteElement(request, this.GetFieldName(4), this.GetFieldValue(4));
				request.Append("<cardExpiry>");
				this.Encoder.WriteElement(request, this.GetFieldName(2), this.GetFieldValue(2));
				this.Encoder.WriteElement(request, this.GetFieldName(3), this.GetFieldValue(3));
				request.Append("</cardExpiry>");
				this.Encoder.WriteElement(request, this.GetFieldName(8), this.GetFieldValue(8));
				this.Encoder.WriteElement(request, "issueNum", this.GetCardIssueNumber());
				this.Encoder.WriteElement(request, this.GetFieldName(6), this.GetFieldValue(6));
				this.Encoder.WriteElement(request, this.GetFieldName(5), this.GetFieldValue(5));
				request.Append("</card>");
				// The authentication children are built in their own buffer, and that text becomes
				// the value of a single authentication element. Shipping uses the same approach
				// below.
				authentication = new TextBuffer();
				this.Encoder.WriteElement(authentication, this.GetFieldName(47), this.GetFieldValue(47));
				this.Encoder.WriteElement(authentication, this.GetFieldName(45), this.GetFieldValue(45));
				this.Encoder.WriteElement(authentication, this.GetFieldName(46), this.GetFieldValue(46));
				this.Encoder.WriteElement(request, "authentication", authentication.GetText());
				request.Append("<billingDetails>");
				this.Encoder.WriteElement(request, this.GetFieldName(14), this.GetFieldValue(14));
				this.Encoder.WriteElement(request, this.GetFieldName(15), this.GetFieldValue(15));
				this.Encoder.WriteElement(request, this.GetFieldName(16), this.GetFieldValue(16));
				this.Encoder.WriteElement(request, this.GetFieldName(18), this.GetFieldValue(18));
				this.Encoder.WriteElement(request, this.GetFieldName(19), this.GetFieldValue(19));
				this.Encoder.WriteElement(request, this.GetFieldName(21), this.GetFieldValue(21));
				this.Encoder.WriteElement(request, this.GetFieldName(20), this.GetFieldValue(20));
				this.Encoder.WriteElement(request, this.GetFieldName(23), this.GetFieldValue(23));
				this.Encoder.WriteElement(request, this.GetFieldName(22), this.GetFieldValue(22));
				request.Append("</billingDetails>");
				shipping = new TextBuffer();
				this.Encoder.WriteElement(shipping, this.GetFieldName(25), this.GetFieldValue(25));
				this.Encoder.WriteElement(shipping, this.GetFieldName(26), this.GetFieldValue(26));
				this.Encoder.WriteElement(shipping, this.GetFieldName(27), this.GetFieldValue(27));
				this.Encoder.WriteElement(shipping, this.GetFieldName(29), this.GetFieldValue(29));
				this.Encoder.WriteElement(shipping, this.GetFieldName(30), this.GetFieldValue(30));
				this.Encoder.WriteElement(shipping, this.GetFieldName(32), this.GetFieldValue(32));
				this.Encoder.WriteElement(shipping, this.GetFieldName(31), this.GetFieldValue(31));
				this.Encoder.WriteElement(shipping, this.GetFieldName(34), this.GetFieldValue(34));
				this.Encoder.WriteElement(shipping, this.GetFieldName(33), this.GetFieldValue(33));
				this.Encoder.WriteElement(request, "shippingDetails", shipping.GetText());
			}
			// addendumData is written only when field 13 has at least one character.
			hasValue = this.LengthOf(this.GetFieldValue(13)) <= 0;
			if(!hasValue){
				request.Append("<addendumData>");
				this.Encoder.WriteElement(request, this.GetFieldName(13), this.GetFieldValue(13));
				request.Append("</addendumData>");
			}
			request.Append("</");
			request.Append(rootName.GetText());
			request.Append(">");
			// The body must be set before ExecuteRequest, which sends whatever body is current.
			this.SetRequestBody(request.GetBytes());
			this.ExecuteRequest();
			this.AddPathSegment(this.response.GetData());
			return rt;
		}

		/// <summary>
		/// Makes sure the gateway URL has a version segment, adjusts card data and amount by
		/// transaction type, then sends the standard request fields plus optional issue number and
		/// start date as name-value form data. The reply is parsed with AddNameValue and written
		/// out through response.WriteFields.
		/// </summary>
		protected internal int BuildCardUpdateRequest(){
			int rt;
			rt = 0;
			TextBuffer url = new TextBuffer();
			url.Set(this.GetGatewayUrl());
			// The URL is lowercased only for the search, so "/VERSION:" or "/version:" both count
			// as already present.
			url.ToLowerCase();
			TextBuffer startDate;
			bool condition = url.IndexOf("version:") >= 0;
			if(!condition){
				// The URL is reloaded from GetGatewayUrl so its original case is kept. For
				// example, a URL ending in "/gw" becomes ".../gw/Version:" followed by
				// GetNetBillingVersion, and that is stored back.
				url.Set(this.GetGatewayUrl());
				url.Append("/Version:");
				url.Append(this.GetNetBillingVersion());
				this.SetGatewayUrl(url.GetText());
			}
			// Type 3 clears CardData and type 5 blanks the amount. This must happen before
			// AddRequestFields so the cleared values are what get sent.
			condition = !(this.GetTransactionType() == 3);
			if(!condition){
				this.CardData.Clear();
			}else{
				condition = !(this.GetTransactionType() == 5);
				if(!condition){
					this.SetTransactionAmount("");
				}
			}
			this.AddRequestFields(false);
			condition = this.LengthOf(this.GetCardIssueNumber()) <= 0;
			if(!condition){
				this.AddFormField("card_issue_number", this.GetCardIssueNumber());
			}
			// The start date is sent only when both month and year are non-empty. They are joined
			// without a separator, so "12" and "30" give "1230".
			condition = this.LengthOf(this.GetCardStartMonth()) <= 0 || !(this.LengthOf(this.GetCardStartYear()) > 0);
			if(!condition){
				startDate = new TextBuffer();
				startDate.Clear();
				startDate.Set(this.GetCardStartMonth());
				startDate.Append(this.GetCardStartYear());
				this.AddFormField("card_start_date", startDate.GetText());
			}
			this.ExecuteOrSend();
			this.AddNameValue(this.response.GetData());
			this.response.WriteFields();
			return rt;
		}

		/// <summary>
		/// Sends the standard and level 2 fields, then flattens level 3 line items into numbered
		/// form fields. Types 3 and 5 first clear card, billing and shipping data so those are not
		/// posted.
		/// </summary>
		protected internal int BuildLevel3Request2(){
			int rt;
			rt = 0;
			TextBuffer fieldName;
			int lineIndex, fieldIndex, specialIndex;
			bool condition = this.GetTransactionType() != 3 && !(this.GetTransactionType() == 5);
			if(!condition){
				this.CardData.Clear();
				this.BillingAddressData.ClearFields();
				this.shippingInfo.Reset();
			}
			this.AddRequestFields(false);
			this.AddLevel2Fields(false);
			// Line items are parsed only when level3Aggregate holds text. An empty aggregate sends
			// just the request and level 2 fields.
			condition = this.level3Aggregate.GetLength() <= 0;
			if(!condition){
				fieldName = new TextBuffer();
				this.lineItems.LoadLevel3Xml(this.level3Aggregate.GetText());
				for(lineIndex = 0; lineIndex < this.lineItems.GetLineItemCount(); lineIndex++){
					for(fieldIndex = 0; fieldIndex < base.LineItemFieldMap.GetCount(); fieldIndex++){
						condition = this.LengthOf(this.GetLevel3FieldValue(lineIndex, fieldIndex)) <= 0;
						if(!condition){
							// Field names get a 1-based line suffix: a mapped name "X" on line
							// index 0 is posted as "X1". Empty values are skipped, so a line can
							// contribute fewer fields than LineItemFieldMap holds.
							fieldName.Set(this.GetLevel3FieldName(fieldIndex));
							fieldName.Append(lineIndex + 1);
							this.AddFormField(fieldName.GetText(), this.GetLevel3FieldValue(lineIndex, fieldIndex));
						}
					}
				}
				// Special fields are posted under their own names, with no line suffix, after all
				// numbered fields.
				for(specialIndex = 0; specialIndex < this.lineItems.GetSpecialFieldCount(); specialIndex++){
					this.AddFormField(this.lineItems.GetSpecialFieldName(specialIndex), this.lineItems.GetSpecialFieldValue(specialIndex));
				}
			}
			this.ExecuteOrSend();
			this.AddNameValue(this.response.GetData());
			this.response.WriteFields();
			return rt;
		}

		/// <summary>
		/// Builds an interface_driver XML document whose inputs depend on the transaction type,
		/// appends every extra field, sends it and passes the reply to AddPathSegment. Type 3
		/// clears billing and shipping data before building.
		/// </summary>
		protected internal int BuildInterfaceDriverRequest(){
			int rt;
			rt = 0;
			TextBuffer request;
			int fieldIndex;
			TextBuffer value;
			int responseIndex;
			bool condition = !(this.GetTransactionType() == 3);
			if(!condition){
				this.BillingAddressData.ClearFields();
				this.shippingInfo.Reset();
			}
			request = new TextBuffer();
			request.Append("<?xml version=\"1.0\"?>");
			request.Append("<interface_driver>");
			request.Append("<trans_catalog>");
			request.Append("<transaction name=\"creditcard\">");
			request.Append("<inputs>");
			// Types 2, 3 and 5 send only fields 35, 0, 1, 36 and 42. Types 3 and 5 also add field
			// 40. All other types walk the whole request field map.
			condition = this.GetTransactionType() != 2 && this.GetTransactionType() != 3 && !(this.GetTransactionType() == 5);
			if(!condition){
				this.Encoder.WriteElement(request, this.GetFieldName(35), this.GetFieldValue(35));
				this.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0));
				this.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1));
				this.Encoder.WriteElement(request, this.GetFieldName(36), this.GetFieldValue(36));
				this.Encoder.WriteElement(request, this.GetFieldName(42), this.GetFieldValue(42));
				condition = this.GetTransactionType() != 3 && !(this.GetTransactionType() == 5);
				if(!condition){
					this.Encoder.WriteElement(request, this.GetFieldName(40), this.GetFieldValue(40));
				}
			}else{
				for(fieldIndex = 0; fieldIndex < base.RequestFieldMap.GetCount(); fieldIndex++){
					// Field index 13 is always skipped in the field-map walk.
					condition = !(fieldIndex == 13);
					if(!condition){
						continue;
					}
					// The branch below is taken only for field 35 when a profile id is set and the
					// type is 0 or 4. It writes "13" for type 4 or "8" for type 0 in place of
					// field 35's own value, followed by the profile id and last four digits.
					condition = !(fieldIndex == 35 && this.LengthOf(this.GetMerchantPartnersProfileId()) > 0) || this.GetTransactionType() != 0 && !(this.GetTransactionType() == 4);
					if(!condition){
						this.Encoder.WriteElement(request, this.GetFieldName(fieldIndex), this.GetTransactionType() == 4 ? "13" : "8", false);
						this.Encoder.WriteElement(request, "userprofileid", this.GetMerchantPartnersProfileId(), false);
						this.Encoder.WriteElement(request, "last4digits", this.GetMerchantPartnersLast4Digits(), false);
					}else{
						// Entries named "FILLER" in the field map produce no element.
						condition = this.CompareText(this.GetFieldName(fieldIndex), "FILLER") == 0;
						if(!condition){
							this.Encoder.WriteElement(request, this.GetFieldName(fieldIndex), this.GetFieldValue(fieldIndex), false);
						}
					}
				}
				// Retail-only elements follow. Swipe data is sent only when at least one track is
				// present, and is URL-encoded before it is written.
				condition = !this.isRetail;
				if(!condition){
					condition = !this.CardData.HasTrack1() && !this.CardData.HasTrack2();
					if(!condition){
						value = new TextBuffer();
						value.AppendUrlEncoded(this.CardData.GetMagneticStripe());
						// An encrypted stripe goes out as encryptedswipedata together with the
						// reader type. A plain one goes out as swipedata.
						condition = !this.CardData.IsEncrypted();
						if(!condition){
							this.Encoder.WriteElement(request, "encryptedswipedata", value.GetText());
							this.Encoder.WriteElement(request, "encryptedreadertype", this.GetEncryptedReaderType());
						}else{
							this.Encoder.WriteElement(request, "swipedata", value.GetText());
						}
					}
					this.Encoder.WriteElement(request, "cardpresent", "1");
					// In retail mode cardpresent is always "1". cardpresentreader is added unless
					// the entry data source is 4.
					condition = this.CardData.GetEntryDataSource() == 4;
					if(!condition){
						this.Encoder.WriteElement(request, "cardpresentreader", "1");
					}
					// customerid is the merchant code followed directly by the customer number,
					// and it is written when either one is non-empty.
					condition = this.LengthOf(this.GetMerchantCode()) <= 0 && !(this.LengthOf(this.GetCustomerNumber()) > 0);
					if(!condition){
						value = new TextBuffer();
						value.Set(this.GetMerchantCode());
						value.Append(this.GetCustomerNumber());
						this.Encoder.WriteElement(request, "customerid", value.GetText());
					}
				}
				// Level 2 data is sent only when the aggregate is non-empty and the type is 0 or
				// 1.
				condition = this.LengthOf(this.GetLevel2Aggregate()) <= 0 || this.GetTransactionType() != 1 && this.GetTransactionType() != 0;
				if(!condition){
					this.level2Data.ReadXml(this.GetLevel2Aggregate());
					request.Append("<purchasecardlevel2>");
					this.Encoder.WriteElement(request, this.GetLevel2FieldName(0), this.GetLevel2FieldValue(0));
					this.Encoder.WriteElement(request, this.GetLevel2FieldName(1), this.GetLevel2FieldValue(1));
					this.Encoder.WriteElement(request, this.GetLevel2FieldName(2), this.GetLevel2FieldValue(2));
					request.Append("</purchasecardlevel2>");
				}
			}
			// Extra fields are appended for every transaction type, after the type-specific
			// inputs.
			for(responseIndex = 0; responseIndex < this.GetExtraFieldCount(); responseIndex++){
				this.Encoder.WriteElement(request, this.GetExtraFieldName(responseIndex), this.GetExtraFieldValue(responseIndex));
			}
			request.Append("</inputs>");
			request.Append("</transaction>");
			request.Append("</trans_catalog>");
			request.Append("</interface_driver>");
			this.SetRequestBody(request.GetBytes());
			this.ExecuteRequest();
			this.AddPathSegment(this.response.GetData());
			return rt;
		}

		/// <summary>
		/// Builds a Request document with one child chosen by transaction type: MarkForCapture for
		/// 2, Reversal for 5, a NewOrder without card number or expiry values for 3, and a full
		/// NewOrder otherwise. It sets PTI-style headers and the content type, sends the request,
		/// and parses the reply with AddPathSegment even on failure. It then stores TxRefIdx from
		/// the reply and, for reversals, maps the error code and text to the response result.
		/// </summary>
		protected internal int BuildOrbitalRequest(){
			int rt;
			rt = 0;
			TextBuffer request = new TextBuffer();
			TextBuffer headers;
			// An empty terminal id is replaced with "001" before any element uses it, and the
			// value is stored, so it persists on the object.
			bool condition = !(this.LengthOf(this.GetTerminalId()) == 0);
			if(!condition)this.SetTerminalId("001");
			request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
			request.Append("<Request>");
			condition = !(this.GetTransactionType() == 2);
			if(!condition){
				request.Append("<MarkForCapture>");
				this.Encoder.WriteElement(request, "OrbitalConnectionUsername", this.connectionUsername.GetText(), false);
				this.Encoder.WriteElement(request, "OrbitalConnectionPassword", this.connectionPassword.GetText(), false);
				this.Encoder.WriteElement(request, this.GetFieldName(40), this.GetFieldValue(40), true);
				this.Encoder.WriteElement(request, this.GetFieldName(36), this.GetFieldValue(36), false);
				// Level 2 elements are written between field 36 and field 1. Level 3 items follow
				// field 42.
				this.AddPurchaseCardLevel2(request);
				this.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1), true);
				this.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0), true);
				this.Encoder.WriteElement(request, "TerminalID", this.GetTerminalId(), true);
				this.Encoder.WriteElement(request, this.GetFieldName(42), this.GetFieldValue(42), true);
				this.AddLevel3LineItems(request);
				request.Append("</MarkForCapture>");
			}else{
				condition = !(this.GetTransactionType() == 5);
				if(!condition){
					request.Append("<Reversal>");
					this.Encoder.WriteElement(request, "OrbitalConnectionUsername", this.connectionUsername.GetText(), false);
					this.Encoder.WriteElement(request, "OrbitalConnectionPassword", this.connectionPassword.GetText(), false);
					this.Encoder.WriteElement(request, this.GetFieldName(42), this.GetFieldValue(42), true);
					// TxRefIdx comes from GetOrbitalTxRefIdx, the counterpart of the setter called
					// after each successful send below.
					this.Encoder.WriteElement(request, "TxRefIdx", this.GetOrbitalTxRefIdx(), false);
					this.Encoder.WriteElement(request, "AdjustedAmt", this.GetOrbitalVoidAdjustedAmount(), false);
					this.Encoder.WriteElement(request, this.GetFieldName(40), this.GetFieldValue(40), false);
					this.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1), true);
					this.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0), true);
					this.Encoder.WriteElement(request, "TerminalID", this.GetTerminalId(), true);
					// OnlineReversalInd is "Y" when GetOrbitalAuthReversal is true and empty
					// otherwise.
					this.Encoder.WriteElement(request, "OnlineReversalInd", this.GetOrbitalAuthReversal() ? "Y" : "", false);
					request.Append("</Reversal>");
				}else{
					condition = !(this.GetTransactionType() == 3);
					if(!condition){
						request.Append("<NewOrder>");
						this.Encoder.WriteElement(request, "OrbitalConnectionUsername", this.connectionUsername.GetText(), false);
						this.Encoder.WriteElement(request, "OrbitalConnectionPassword", this.connectionPassword.GetText(), false);
						this.Encoder.WriteElement(request, "IndustryType", base.FindExtraFieldValue("IndustryType"));
						this.Encoder.WriteElement(request, this.GetFieldName(35), this.GetFieldValue(35));
						this.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1), true);
						this.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0), true);
						this.Encoder.WriteElement(request, "TerminalID", this.GetTerminalId(), true);
						// For type 3 the card number (field 4) and field 2 are written with empty
						// values rather than the stored ones.
						this.Encoder.WriteElement(request, this.GetFieldName(4), "", true);
						this.Encoder.WriteElement(request, this.GetFieldName(2), "", true);
						this.Encoder.WriteElement(request, "CurrencyCode", this.GetCurrencyCode(), true);
						this.Encoder.WriteElement(request, "CurrencyExponent", this.GetCurrencyExponent(), true);
						this.Encoder.WriteElement(request, "CustomerProfileFromOrderInd", this.GetOrbitalCustomerProfileFromOrderInd(), true);
						this.Encoder.WriteElement(request, this.GetFieldName(13), this.GetFieldValue(13));
						this.Encoder.WriteElement(request, "CustomerProfileOrderOverrideInd", this.GetOrbitalCustomerProfileOrderOverrideInd());
						this.Encoder.WriteElement(request, this.GetFieldName(40), this.GetFieldValue(40), true);
						this.Encoder.WriteElement(request, this.GetFieldName(36), this.GetFieldValue(36), true);
						this.Encoder.WriteElement(request, this.GetFieldName(39), this.GetFieldValue(39));
						this.AddPurchaseCardLevel2(request);
						this.Encoder.WriteElement(request, this.GetFieldName(42), this.GetFieldValue(42), true);
						this.AddLevel3LineItems(request);
						// Field 43 is written only for card types 1, 2, 3, 4 and 7.
						condition = this.CardData.GetCardType() != 1 && this.CardData.GetCardType() != 7 && this.CardData.GetCardType() != 2 && this.CardData.GetCardType() != 3 && !(this.CardData.GetCardType() == 4);
						if(!condition){
							this.Encoder.WriteElement(request, this.GetFieldName(43), this.GetFieldValue(43));
						}
						request.Append("</NewOrder>");
					}else{
						request.Append("<NewOrder>");
						this.Encoder.WriteElement(request, "OrbitalConnectionUsername", this.connectionUsername.GetText(), false);
						this.Encoder.WriteElement(request, "OrbitalConnectionPassword", this.connectionPassword.GetText(), false);
						this.Encoder.WriteElement(request, "IndustryType", base.FindExtraFieldValue("IndustryType"));
						this.Encoder.WriteElement(request, this.GetFieldName(35), this.GetFieldValue(35));
						this.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1), true);
						this.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0), true);
						this.Encoder.WriteElement(request, "TerminalID", this.GetTerminalId(), true);
						this.Encoder.WriteElement(request, this.GetFieldName(4), this.GetFieldValue(4));
						// FormatExpirationDate(2) decides field 2. An empty result writes an empty
						// element, "0100" omits the element entirely, and any other value is
						// written.
						condition = !(this.LengthOf(this.FormatExpirationDate(2)) == 0);
						if(!condition){
							this.Encoder.WriteElement(request, this.GetFieldName(2), "");
						}else{
							condition = this.CompareText(this.FormatExpirationDate(2), "0100") == 0;
							if(!condition){
								this.Encoder.WriteElement(request, this.GetFieldName(2), this.FormatExpirationDate(2));
							}
						}
						this.Encoder.WriteElement(request, "CurrencyCode", this.GetCurrencyCode());
						this.Encoder.WriteElement(request, "CurrencyExponent", this.GetCurrencyExponent());
						// Field 6 is written only for card types 1 and 4.
						condition = this.CardData.GetCardType() != 1 && !(this.CardData.GetCardType() == 4);
						if(!condition){
							this.Encoder.WriteElement(request, this.GetFieldName(6), this.GetFieldValue(6));
						}
						this.Encoder.WriteElement(request, this.GetFieldName(5), this.GetFieldValue(5));
						this.Encoder.WriteElement(request, this.GetFieldName(20), this.GetFieldValue(20));
						this.Encoder.WriteElement(request, this.GetFieldName(16), this.GetFieldValue(16));
						this.Encoder.WriteElement(request, this.GetFieldName(17), this.GetFieldValue(17));
						this.Encoder.WriteElement(request, this.GetFieldName(18), this.GetFieldValue(18));
						this.Encoder.WriteElement(request, this.GetFieldName(19), this.GetFieldValue(19));
						this.Encoder.WriteElement(request, this.GetFieldName(23), this.GetFieldValue(23));
						this.Encoder.WriteElement(request, this.GetFieldName(7), this.GetFieldValue(7));
						this.Encoder.WriteElement(request, this.GetFieldName(21), this.GetFieldValue(21));
						this.Encoder.WriteElement(request, this.GetFieldName(31), this.GetFieldValue(31));
						this.Encoder.WriteElement(request, this.GetFieldName(27), this.GetFieldValue(27));
						this.Encoder.WriteElement(request, this.GetFieldName(28), this.GetFieldValue(28));
						this.Encoder.WriteElement(request, this.GetFieldName(29), this.GetFieldValue(29));
						this.Encoder.WriteElement(request, this.GetFieldName(30), this.GetFieldValue(30));
						this.Encoder.WriteElement(request, this.GetFieldName(34), this.GetFieldValue(34));
						this.Encoder.WriteElement(request, this.GetFieldName(25), this.GetFieldValue(25));
						this.Encoder.WriteElement(request, this.GetFieldName(32), this.GetFieldValue(32));
						this.Encoder.WriteElement(request, "CustomerProfileFromOrderInd", this.GetOrbitalCustomerProfileFromOrderInd());
						this.Encoder.WriteElement(request, this.GetFieldName(13), this.GetFieldValue(13));
						this.Encoder.WriteElement(request, "CustomerProfileOrderOverrideInd", this.GetOrbitalCustomerProfileOrderOverrideInd());
						this.Encoder.WriteElement(request, this.GetFieldName(47), this.GetFieldValue(47));
						// For card type 2, field 45 is left out here and its value is sent later
						// under the name AAV, after the level 2 elements.
						condition = this.CardData.GetCardType() == 2;
						if(!condition){
							this.Encoder.WriteElement(request, this.GetFieldName(45), this.GetFieldValue(45));
						}
						this.Encoder.WriteElement(request, this.GetFieldName(46), this.GetFieldValue(46));
						this.Encoder.WriteElement(request, this.GetFieldName(41), this.GetFieldValue(41));
						this.Encoder.WriteElement(request, this.GetFieldName(40), this.GetFieldValue(40), true);
						this.Encoder.WriteElement(request, this.GetFieldName(36), this.GetFieldValue(36));
						this.Encoder.WriteElement(request, this.GetFieldName(39), this.GetFieldValue(39));
						this.AddPurchaseCardLevel2(request);
						condition = !(this.CardData.GetCardType() == 2);
						if(!condition){
							this.Encoder.WriteElement(request, "AAV", this.GetFieldValue(45));
						}
						this.AddLevel3LineItems(request);
						condition = this.CardData.GetCardType() != 1 && this.CardData.GetCardType() != 7 && this.CardData.GetCardType() != 2 && this.CardData.GetCardType() != 3 && !(this.CardData.GetCardType() == 4);
						if(!condition){
							this.Encoder.WriteElement(request, this.GetFieldName(43), this.GetFieldValue(43));
						}
						request.Append("</NewOrder>");
					}
				}
			}
			request.Append("</Request>");
			// Header lines are joined with CRLF. Interface-Version has no trailing CRLF, and
			// custom headers are prefixed with one, so the block never ends with a separator.
			headers = new TextBuffer();
			headers.Append("Content-Transfer-Encoding: text\r\n");
			headers.Append("MIME-Version: 1.0\r\n");
			headers.Append("Request-Number: 1\r\n");
			headers.Append("Document-Type: Request\r\n");
			// Trace-Number and Merchant-ID are added only when field 38 is non-empty. Merchant-ID
			// takes field 0's value.
			condition = this.LengthOf(this.GetFieldValue(38)) <= 0;
			if(!condition){
				headers.Append("Trace-Number: ");
				headers.Append(this.GetFieldValue(38));
				headers.Append("\r\n");
				headers.Append("Merchant-ID: ");
				headers.Append(this.GetFieldValue(0));
				headers.Append("\r\n");
			}
			headers.Append("Interface-Version: IBiz E-Payment Integrator V6");
			condition = this.LengthOf(this.GetCustomHeaders()) <= 0;
			if(!condition){
				headers.Append("\r\n");
				headers.Append(this.GetCustomHeaders());
			}
			this.SetExtraHeaders(headers.GetText());
			this.SetRequestContentType("application/PTI60");
			this.SetRequestBody(request.GetBytes());
			// A CodedException from the send still has its response data parsed before being
			// rethrown, so the reply's fields stay readable after a failure.
			try{
				this.ExecuteRequest();
			}catch(CodedException error){
				this.AddPathSegment(this.response.GetData());
				throw error;
			}
			this.AddPathSegment(this.response.GetData());
			// The stored TxRefIdx comes from the first Response child of the parsed reply.
			this.SetOrbitalTxRefIdx(this.TryGetProperty("/Response/[1]/TxRefIdx"));
			// For reversals the result code and text are replaced by the error code and text, and
			// a code of exactly "0" marks the response approved.
			condition = !(this.GetTransactionType() == 5);
			if(!condition){
				this.response.SetCode(this.response.GetErrorCode());
				this.response.SetText(this.response.GetErrorText());
				condition = !(this.CompareText(this.response.GetCode(), "0") == 0);
				if(!condition)this.response.SetApproved(true);
			}
			return rt;
		}

		/// <summary>
		/// Writes level 2 tax-exempt and field 1 elements into the caller's buffer when
		/// level2Aggregate is non-empty. Otherwise it writes nothing. The aggregate XML is re-read
		/// on each call.
		/// </summary>
		protected internal int AddPurchaseCardLevel2(TextBuffer request){
			int rt;
			rt = 0;
			bool condition = this.level2Aggregate.GetLength() > 0;
			if(condition){
				this.level2Data.ReadXml(this.GetLevel2Aggregate());
				TextBuffer taxExempt = new TextBuffer();
				// The tax-exempt value is remapped for this format: 1 becomes "2", 2 becomes "1",
				// and 0 or any other value becomes "0".
				switch(this.level2Data.GetTaxExempt()){
				case 1:
					taxExempt.Set("2");
					break;
				case 2:
					taxExempt.Set("1");
					break;
				case 0:
				default:
					taxExempt.Set("0");
					break;
				}
				this.Encoder.WriteElement(request, this.GetLevel2FieldName(2), taxExempt.GetText());
				this.Encoder.WriteElement(request, this.GetLevel2FieldName(1), this.GetLevel2FieldValue(1));
			}
			return rt;
		}

		/// <summary>
		/// Appends level 2 fields 0, 4, the level 2 special fields, 6 and 5, then order-level level
		/// 3 special fields and a PC3LineItemArray. Each part is written only when its aggregate is
		/// non-empty.
		/// </summary>
		protected internal int AddLevel3LineItems(TextBuffer request){
			int rt;
			rt = 0;
			int specialIndex;
			ValueList names, values;
			int fieldIndex;
			TextBuffer number;
			int lineIndex;
			bool condition = this.level2Aggregate.GetLength() <= 0;
			if(!condition){
				this.level2Data.ReadXml(this.GetLevel2Aggregate());
				this.Encoder.WriteElement(request, this.GetLevel2FieldName(0), this.GetLevel2FieldValue(0));
				this.Encoder.WriteElement(request, this.GetLevel2FieldName(4), this.GetLevel2FieldValue(4));
				for(specialIndex = 0; specialIndex < this.level2Data.GetSpecialCount(); specialIndex++){
					this.Encoder.WriteElement(request, this.level2Data.GetSpecialName(specialIndex), this.level2Data.GetSpecialValue(specialIndex));
				}
				this.Encoder.WriteElement(request, this.GetLevel2FieldName(6), this.GetLevel2FieldValue(6));
				this.Encoder.WriteElement(request, this.GetLevel2FieldName(5), this.GetLevel2FieldValue(5));
			}
			condition = this.level3Aggregate.GetLength() <= 0;
			if(!condition){
				this.lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());
				names = new ValueList();
				values = new ValueList();
				// A line index of -1 is passed to collect the order-level special fields, which
				// are written before the line count.
				this.lineItems.FilterSpecialFields(-1, names, values);
				for(fieldIndex = 0; fieldIndex < names.GetCount(); fieldIndex++){
					this.Encoder.WriteElement(request, names.GetItemText(fieldIndex), values.GetItemText(fieldIndex));
				}
				// PC3LineItemCount and the array are written only when at least one line item is
				// parsed. With three lines the count is "3" and PC3DtlIndex runs 1, 2, 3.
				condition = this.lineItems.GetLineItemCount() <= 0;
				if(!condition){
					number = new TextBuffer();
					number.Append(this.lineItems.GetLineItemCount());
					this.Encoder.WriteElement(request, "PC3LineItemCount", number.GetText());
					request.Append("<PC3LineItemArray>");
					for(lineIndex = 0; lineIndex < this.lineItems.GetLineItemCount(); lineIndex++){
						request.Append("<PC3LineItem>");
						number.Clear();
						number.Append(lineIndex + 1);
						this.Encoder.WriteElement(request, "PC3DtlIndex", number.GetText());
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(3), this.GetLevel3FieldValue(lineIndex, 3));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(6), this.GetLevel3FieldValue(lineIndex, 6));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(0), this.GetLevel3FieldValue(lineIndex, 0));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(4), this.GetLevel3FieldValue(lineIndex, 4));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(11), this.GetLevel3FieldValue(lineIndex, 11));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(12), this.GetLevel3FieldValue(lineIndex, 12));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(9), this.GetLevel3FieldValue(lineIndex, 9));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(7), this.GetLevel3FieldValue(lineIndex, 7));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(1), this.GetLevel3FieldValue(lineIndex, 1));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(5), this.GetLevel3FieldValue(lineIndex, 5));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(10), this.GetLevel3FieldValue(lineIndex, 10));
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(13), this.GetLevel3FieldValue(lineIndex, 13));
						// The same names and values lists are reused with each line index to
						// collect that line's special fields, which come after the fixed fields.
						this.lineItems.FilterSpecialFields(lineIndex, names, values);
						for(fieldIndex = 0; fieldIndex < names.GetCount(); fieldIndex++){
							this.Encoder.WriteElement(request, names.GetItemText(fieldIndex), values.GetItemText(fieldIndex));
						}
						// Field 8 gets the line's value only when GetApplePayData equals "000001".
						// Otherwise the element is written empty.
						this.Encoder.WriteElement(request, this.GetLevel3FieldName(8), this.CompareText(this.GetApplePayData(), "000001") == 0 ? this.GetLevel3FieldValue(lineIndex, 8) : "");
						request.Append("</PC3LineItem>");
					}
					request.Append("</PC3LineItemArray>");
				}
			}
			return rt;
		}

		/// <summary>
		/// Posts form data whose amount fields depend on transaction type, builds the endpoint URL
		/// from GetCardIssueNumber plus a type-specific suffix, sends, decodes entities in the
		/// reply, parses it as name-value pairs and sets the approved flag.
		/// </summary>
		protected internal int ProcessSettlement(){
			int rt;
			rt = 0;
			TextBuffer url, reply;
			// For type 3 the amount is moved into RefundAmount, and for type 2 into SettleAmount.
			// In both cases the transaction amount, merchant amount and convenience fee are
			// blanked before AddRequestFields runs.
			bool condition = !(this.GetTransactionType() == 3);
			if(!condition){
				this.AddFormField("RefundAmount", this.GetTransactionAmount());
				this.SetTransactionAmount("");
				this.SetPayDirectMerchantAmount("");
				this.SetConvenienceFee("");
			}else{
				condition = !(this.GetTransactionType() == 2);
				if(!condition){
					this.AddFormField("SettleAmount", this.GetTransactionAmount());
					this.SetTransactionAmount("");
					this.SetPayDirectMerchantAmount("");
					this.SetConvenienceFee("");
				}else{
					// For other types, when both the convenience fee and merchant amount are
					// empty, the merchant amount takes the transaction amount and the fee becomes
					// "0.00".
					condition = this.convenienceFee.GetLength() != 0 || this.payDirectMerchantAmount.GetLength() != 0;
					if(!condition){
						this.SetPayDirectMerchantAmount(this.GetTransactionAmount());
						this.SetConvenienceFee("0.00");
					}
				}
			}
			this.AddRequestFields(false);
			this.AddFormField("SettleMerchantCode", this.GetPayDirectSettleMerchantCode());
			this.AddFormField("ConvenienceFee", this.GetConvenienceFee());
			this.AddFormField("MerchantAmount", this.GetPayDirectMerchantAmount());
			url = new TextBuffer();
			url.Set(this.GetCardIssueNumber());
			// A value ending in ".com" gets a "/" appended, and only a value that then ends in "/"
			// gets a suffix. A value ending ".com" with type 0 becomes
			// ".com/ProcessTransactionCreditCard". Types outside 0, 1, 2, 3 and 5 add nothing, and
			// any other value is used unchanged.
			condition = !url.EndsWith(".com");
			if(!condition)url.Append("/");
			condition = !url.EndsWith("/");
			if(!condition){
				switch(this.GetTransactionType()){
				case 1:
					url.Append("ProcessTransactionCreditCardAuthorization");
					break;
				case 0:
					url.Append("ProcessTransactionCreditCard");
					break;
				case 2:
					url.Append("ProcessTransactionCreditCardSettle");
					break;
				case 3:
				case 5:
					url.Append("ProcessTransactionReversal");
					break;
				}
			}
			reply = new TextBuffer();
			base.SetGatewayUrl(url.GetText());
			this.ExecuteOrSend();
			reply.Set(this.response.GetData());
			// HTML entities are decoded in a copy of the reply before name-value parsing.
			this.Encoder.DecodeEntities(reply);
			this.AddNameValue(reply.GetText());
			this.SetApprovedFlag();
			return rt;
		}

		/// <summary>
		/// Posts the request and level 2 fields, then reads fields from the HTML reply. If the page
		/// lacks the user-request marker comment, it extracts an error or order-information message
		/// by string search and returns without setting the approved flag. Otherwise it scans the
		/// form fields after the marker into the response fields, then sets the approved flag.
		/// </summary>
		protected internal int ParseHtmlResponse(){
			int rt;
			rt = 0;
			this.SetPostMode(1);
			this.AddRequestFields(false);
			this.AddLevel2Fields(false);
			this.ExecuteOrSend();
			HtmlFormScanner scanner = new HtmlFormScanner(((ChannelState)this).ResponseBuffer);
			scanner.SetCheckBalance(false);
			TextBuffer page = new TextBuffer();
			page.Set(this.response.GetData());
			int fieldsStart = page.IndexOf("<!-- Fields from the user request -->");
			TextBuffer text;
			int errorStart, errorEnd, position, headerEnd, bodyStart, messageEnd, commentStart, formIndex, fieldIndex;
			bool condition = !(fieldsStart == -1);
			if(!condition){
				text = new TextBuffer();
				// The error text runs from "Error:" up to the next "<br>", or "</li>" if there is
				// none. "Error: bad card<br>" yields length 15, so "Error: bad card" goes to
				// fields 1 and 10. If no end is found, parsing falls through to the table.
				errorStart = page.IndexOf("Error:");
				condition = errorStart < 0;
				if(!condition){
					errorEnd = page.IndexOf("<br>", errorStart);
					condition = !(errorEnd == -1);
					if(!condition){
						errorEnd = page.IndexOf("</li>", errorStart);
					}
					condition = errorEnd <= 0;
					if(!condition){
						text.Set(page.Substring(errorStart));
						text.Truncate(errorEnd - errorStart);
						text.Trim();
						this.OnFieldParsed(1, text.GetText());
						this.OnFieldParsed(10, text.GetText());
						return rt;
					}
				}
				// Each step searches from the previous position, and a -1 from any search leaves
				// position negative, so every later step is skipped.
				position = page.IndexOf("<table id=\"order-information\"");
				condition = position < 0;
				if(!condition){
					position = page.IndexOf("<tr>", position);
				}
				condition = position < 0;
				if(!condition){
					position = page.IndexOf("<th", position);
				}
				condition = position < 0;
				if(!condition){
					position = page.IndexOf(">", position);
				}
				condition = position < 0;
				if(!condition){
					// Moves past the ">" of the th tag so the header text starts at its first
					// character. The header text goes to field 10.
					position++;
				}
				condition = position < 0;
				if(!condition){
					headerEnd = page.IndexOf("</th>", position);
					condition = headerEnd <= 0;
					if(!condition){
						text.Set(page.Substring(position));
						text.Truncate(headerEnd - position);
						text.Trim();
						this.OnFieldParsed(10, text.GetText());
					}
				}
				condition = position < 0;
				if(!condition){
					// The message cell is searched from the first "<tbody>" after the header, or
					// from the first "<tr" if there is no tbody. Its text up to "<br" goes to
					// field 1.
					bodyStart = page.IndexOf("<tbody>", position);
					condition = bodyStart >= 0;
					if(!condition)bodyStart = page.IndexOf("<tr", position);
					position = bodyStart;
				}
				condition = position < 0;
				if(!condition){
					position = page.IndexOf("<td", position);
				}
				condition = position < 0;
				if(!condition){
					position = page.IndexOf(">", position);
				}
				condition = position < 0;
				if(!condition){
					position++;
				}
				condition = position < 0;
				if(!condition){
					messageEnd = page.IndexOf("<br", position);
					condition = messageEnd <= 0;
					if(!condition){
						text.Set(page.Substring(position));
						text.Truncate(messageEnd - position);
						text.Trim();
						this.OnFieldParsed(1, text.GetText());
					}
				}
				return rt;
			}
			// 37 is the length of the marker comment, so the page is cut to start right after it.
			// It is then cut again at the next "<!--", if any.
			fieldsStart += 37;
			page.RemoveStart(fieldsStart);
			commentStart = page.IndexOf("<!--");
			condition = commentStart == -1;
			if(!condition)page.Truncate(commentStart);
			scanner.WriteString(page.GetText());
			// Each scanned name is compared with every response field map entry. A match passes
			// the scanned value to OnFieldParsed under that entry's index.
			for(formIndex = 0; formIndex < scanner.IgnoresBadAttributePrefixes(); formIndex++){
				for(fieldIndex = 0; fieldIndex < base.ResponseFieldMap.GetCount(); fieldIndex++){
					condition = !(this.CompareText(scanner.GetName(formIndex), base.ResponseFieldMap.GetItemText(fieldIndex)) == 0);
					if(!condition){
						this.OnFieldParsed(fieldIndex, scanner.GetValue(formIndex));
					}
				}
			}
			// The scanner's output becomes field 1 only when no response text was set and the
			// output is non-empty.
			condition = this.LengthOf(this.response.GetText()) != 0 || !(this.LengthOf(scanner.GetOutput()) > 0);
			if(!condition){
				this.OnFieldParsed(1, scanner.GetOutput());
			}
			this.SetApprovedFlag();
			return rt;
		}

		protected internal int BuildVpsRequest(){
			int rt;
			rt = 0;
			TextBuffer headers = new TextBuffer();
			this.SetRequestContentType("text/namevalue");
			headers.Set("X-VPS-VIT-CLIENT-CERTIFICATION-ID: YOUR_CERTIFICATION_ID\n");
			headers.Append("X-VPS-CLIENT-TIMEOUT: ");
			// The timeout header carries the value from ITimeoutProvider.GetTimeout.
			headers.Append(((ITimeoutProvider)this).GetTimeout());
			headers.Append("\n");
			headers.Append("X-VPS-VIT-Integration-Product: InPay\n");
			headers.Append("X-VPS-VIT-Integration-Version: 6.0");
			int index;
			TextBuffer fieldName;
			int lineIndex, fieldIndex;
			FieldBag body;
			FormDataPart part;
			TextBuffer avs;
			bool condition = this.LengthOf(this.GetInvoiceNumber()) <= 0;
			if(!condition){
				// X-VPS-REQUEST-ID is the invoice number and is added only when one is set.
				headers.Append("\nX-VPS-REQUEST-ID: ");
				headers.Append(this.GetInvoiceNumber());
			}
			condition = this.LengthOf(this.GetCustomHeaders()) <= 0;
			if(!condition){
				headers.Append("\r\n");
				headers.Append(this.GetCustomHeaders());
			}
			this.SetExtraHeaders(headers.GetText());
			condition = !this.inquiryMode;
			if(!condition){
				this.AddFormField("TRXTYPE", "I");
				this.AddFormField(this.GetFieldName(0), this.GetFieldValue(0));
				this.AddFormField(this.GetFieldName(1), this.GetFieldValue(1));
				// An inquiry needs either field 42 or a CUSTREF extra field. With neither,
				// CodedException 593 is thrown before anything is sent.
				condition = this.LengthOf(this.GetFieldValue(42)) <= 0;
				if(!condition){
					this.AddFormField(this.GetFieldName(42), this.GetFieldValue(42));
				}else{
					condition = this.ExtraFieldNames.IndexOfItem("CUSTREF") >= 0;
					if(!condition){
						throw new CodedException(593, "You must add the CUSTREF SpecialField or pass the ResponseTransactionId into this configuration setting to submit an Inquiry.");
					}
				}
				for(index = 0; index < this.ExtraFieldNames.GetCount(); index++){
					this.AddFormField(this.ExtraFieldNames.GetItemText(index), this.ExtraFieldValues.GetItemText(index));
				}
			}else{
				// For PayFlowProUpload the amount is cleared and the request is sent as type
				// "L".
				condition = !this.payFlowProUpload;
				if(!condition){
					this.SetTransactionAmount("");
					this.AddFormField("TRXTYPE", "L");
					this.AddRequestFields(false);
					for(index = 0; index < this.ExtraFieldNames.GetCount(); index++){
						this.AddFormField(this.ExtraFieldNames.GetItemText(index), this.ExtraFieldValues.GetItemText(index));
					}
				}else{
					condition = !(this.GetTransactionType() == 3);
					if(!condition){
						this.CardData.Clear();
					}else{
						condition = !(this.GetTransactionType() == 5);
						if(!condition){
							this.SetTransactionAmount("");
						}
					}
					// For types 0, 1 and 4 with an original transaction id, card data is cleared
					// and ORIGID sent, so the earlier transaction supplies the card.
					condition = this.LengthOf(this.GetOriginalTransactionId()) <= 0 || this.GetTransactionType() != 0 && this.GetTransactionType() != 1 && !(this.GetTransactionType() == 4);
					if(!condition){
						this.CardData.Clear();
						this.AddFormField("ORIGID", this.GetOriginalTransactionId());
					}
					this.AddRequestFields(false);
					condition = !this.isRetail;
					if(!condition){
						// A SWIPE field is added only for retail, non-keyed card data with no
						// original id. Its name embeds the stripe length, so a 40-character stripe
						// is posted as "SWIPE[40]".
						condition = this.CardData.IsKeyed() || this.LengthOf(this.GetOriginalTransactionId()) != 0;
						if(!condition){
							fieldName = new TextBuffer();
							fieldName.Set("SWIPE[");
							fieldName.Append(this.LengthOf(this.CardData.GetMagneticStripe()));
							fieldName.Append("]");
							this.AddFormField(fieldName.GetText(), this.CardData.GetMagneticStripe());
						}
					}
					this.AddLevel2Fields(false);
					condition = this.level3Aggregate.GetLength() <= 0;
					if(!condition){
						fieldName = new TextBuffer();
						this.lineItems.LoadLevel3Xml(this.level3Aggregate.GetText());
						// Line fields are posted with a 1-based line suffix and empty values
						// skipped, as in BuildLevel3Request2.
						for(lineIndex = 0; lineIndex < this.lineItems.GetLineItemCount(); lineIndex++){
							for(fieldIndex = 0; fieldIndex < base.LineItemFieldMap.GetCount(); fieldIndex++){
								condition = this.LengthOf(this.GetLevel3FieldValue(lineIndex, fieldIndex)) <= 0;
								if(!condition){
									fieldName.Set(this.GetLevel3FieldName(fieldIndex));
									fieldName.Append(lineIndex + 1);
									this.AddFormField(fieldName.GetText(), this.GetLevel3FieldValue(lineIndex, fieldIndex));
								}
							}
						}
					}
				}
			}
			// USER comes from GetMerchantLogin unless an extra field named USER already exists.
			condition = this.ExtraFieldNames.IndexOfItem("USER") >= 0;
			if(!condition){
				this.AddFormField("USER", this.GetMerchantLogin());
			}
			body = new FieldBag();
			// The body joins each form part's name and content id as "name=value" with "&" between
			// parts and none at the end. Three parts give "a=1&b=2&c=3".
			for(index = 0; index < base.GetFormPartCount(); index++){
				part = this.GetFormPart(index);
				body.Append(part.GetDispositionName());
				body.Append("=");
				body.Append(part.GetContentId());
				condition = index >= base.GetFormPartCount() - 1;
				if(!condition){
					body.Append("&");
				}
			}
			// Post mode is reset to 0 only after the form parts have been read into the body.
			base.SetPostMode(0);
			this.SetRequestBody(body.GetBytes());
			this.ExecuteRequest();
			this.AddNameValue(this.response.GetData());
			avs = new TextBuffer();
			// The AVSZIP property from the parsed reply is appended directly to the existing AVS
			// result.
			avs.Set(this.response.GetAvsResult());
			avs.Append(this.GetProperty("AVSZIP"));
			this.response.SetAvsResult(avs.GetText());
			return rt;
		}
	}
}
