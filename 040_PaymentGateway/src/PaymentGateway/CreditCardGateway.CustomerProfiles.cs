/*
 * Builds, sends and parses card requests in several formats: form fields, a SOAP envelope, and two
 * XML transaction documents. Each method adds to the shared request state (form fields, Encoder
 * output, level2Data, lineItems), calls ExecuteOrSend or ExecuteRequest, and then moves response
 * data into the response object. Most then finish with SetApprovedFlag or response.WriteFields.
 * Some methods catch and ignore a CodedException from sending, so their parsing still runs on
 * whatever response data is present. Hash helpers (MD5 digests and a tamper seal) either add a
 * field to the request or check the reply, depending on the method.
 */
using System;
using System.Text;
using System.Security.Cryptography;
using System.Runtime.CompilerServices;

namespace PaymentGateway {
	internal partial class CreditCardGateway : GatewayFieldConfigurator {

		/// <summary>
		/// Adds the request fields and level 2 fields (both called with true) and the card-code
		/// presence flags. It then builds the endpoint URL from the GetCardIssueNumber value,
		/// sends, and reads Code and Message from an XML reply. It returns 0.
		/// </summary>
		protected internal int VerifyCardCode() {
			int r= 0;
			AddRequestFields(true);
			AddLevel2Fields(true);

			// A presence value of 2 sends codeIllegible=true and 3 sends noCodeOnCard=true. Any
			// other value sends both as false, so both fields are always present.
			if (CardData.GetCvvPresence() == 2) {
				AddFormField("codeIllegible","true");
				AddFormField("noCodeOnCard","false");
			}
			else if (CardData.GetCvvPresence() == 3) {
				AddFormField("codeIllegible","false");
				AddFormField("noCodeOnCard","true");
			}
			else {
				AddFormField("codeIllegible","false");
				AddFormField("noCodeOnCard","false");
			}

			// A URL ending in "gateway.asmx" gets a '/'. Any URL that then ends in '/' gets the
			// operation name for the transaction type appended, so ".../gateway.asmx" becomes
			// ".../gateway.asmx/" + name. A URL ending in anything else is used unchanged.
			TextBuffer pc = new TextBuffer();
			pc.Set(GetCardIssueNumber());
			if (pc.EndsWith("gateway.asmx")) pc.Append("/");
			if (pc.EndsWith("/")) pc.Append(OperationNames.GetItemText(GetTransactionType()));
			base.SetGatewayUrl(pc.GetText());
			ExecuteOrSend();
			TextBuffer pd = new TextBuffer();
			pd.Set(response.GetData());
			pd.Set(BufferUtil.Convert(9,pd.GetText()));
			// Only a body containing "<string" is parsed as XML; any other body goes to
			// AddPathSegment as a whole.
			int p8 = pd.IndexOf("<string");
			if (p8 != -1) { //we have a valid message
				try {
					MarkupParser o8 = new MarkupParser(null,new object());
					o8.Restart();
					o8.SetBuildTree(true);
					o8.WriteString(pd.GetText());
					// The Code value goes to field 0, and a response code equal to "856" sets
					// approval directly. If any step throws a CodedException, the remaining steps
					// are skipped and the values already set are kept.
					o8.ValidatePath("/string/Response/Code");
					OnFieldParsed(0,o8.GetCurrentValue());
					if (CompareOrdinal(response.GetCode(),"856") == 0) response.SetApproved(true);
					o8.ValidatePath("/string/Response/Message");
					OnFieldParsed(1,o8.GetCurrentValue());
				}
				catch (CodedException p6) {

				}
			}
			else AddPathSegment(pd.GetText());

			// Runs for both the XML and the non-XML reply, after any direct approval set above.
			SetApprovedFlag();
			return r;
		}

		/// <summary>
		/// Builds a SOAP envelope whose body element is named by field 35. Types 0 and 1 write a
		/// paymentRequest, types 2, 3 and 5 write a modificationRequest, and any other type throws
		/// 511 before anything is sent. It posts the envelope, ignores a CodedException from the
		/// request, parses the reply in ProcessAdditionalData and returns 0.
		/// </summary>
		protected internal int BuildSoapEnvelope() {
			int r = 0;
			TextBuffer p1 = new TextBuffer();
			TextBuffer p2 = new TextBuffer();
			TextBuffer p3 = new TextBuffer();

			// p2 is the namespace text for request-level elements and p3 the one for amount
			// elements; AddField puts one of them after each element name.
			p2.Set("http://payment.services.adyen.com");
			p3.Set("http://common.services.adyen.com");

			p1.Append("<?xml version=\"1.0\"?>\r\n");
			p1.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\" \r\n");
			p1.Append("               xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" \r\n ");
			p1.Append("               xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">\r\n");
			p1.Append("  <soap:Body>\r\n");
			p1.Append("<"+GetFieldValue(35));
			p1.Append(" "+p2.GetText());
			p1.Append("\">\r\n");

			switch (GetTransactionType()) {
				case 0:
				case 1: 
					p1.Append("    <ns1:paymentRequest>\r\n");
					// The amount block is written only when the transaction amount is non-empty;
					// it holds field 37 followed by field 36.
					if (base.LengthOf(this.GetTransactionAmount()) > 0){
						p1.Append("      <amount xmlns=\"http://payment.services.adyen.com\">\r\n");
						AddField(p1,GetFieldName(37),GetFieldValue(37),p3.GetText());
						AddField(p1,GetFieldName(36),GetFieldValue(36),p3.GetText());
						p1.Append("      </amount>\r\n");
					}
					p1.Append("      <card xmlns=\"http://payment.services.adyen.com\">\r\n");
					Encoder.WriteElement(p1,GetFieldName(5),GetFieldValue(5));
					Encoder.WriteElement(p1,GetFieldName(2),GetFieldValue(2));
					Encoder.WriteElement(p1,GetFieldName(3),FormatExpirationDate(3));
					Encoder.WriteElement(p1,GetFieldName(7),GetFieldValue(7));
					Encoder.WriteElement(p1,GetFieldName(4),GetFieldValue(4));
					// billingAddress is written when any of address, city, state, zip or country
					// is non-empty; address2 alone does not trigger it.
					if (base.LengthOf(BillingAddressData.GetAddress()) > 0 || base.LengthOf(BillingAddressData.GetCity()) > 0 || base.LengthOf(BillingAddressData.GetState()) > 0 || base.LengthOf(BillingAddressData.GetZip()) > 0 || base.LengthOf(BillingAddressData.GetCountry()) > 0) {
						p1.Append("\r\n<billingAddress xmlns=\""+p2.GetText()+"\">\r\n");
						AddField(p1,GetFieldName(18),GetFieldValue(18),p3.GetText());
						// When address2 is present, fields 16 and 17 are sent as given. Otherwise
						// field 16 is split: ParseNumber's result becomes the value for field 17,
						// and the text after the first space becomes the value for field 16.
						if (base.LengthOf(BillingAddressData.GetAddress2()) > 0) {
							AddField(p1,GetFieldName(16),GetFieldValue(16),p3.GetText());
							AddField(p1,GetFieldName(17),GetFieldValue(17),p3.GetText());
						}
						else{
							// Example: for "12 Main St", if ParseNumber returns 12, field 16 is
							// sent as "Main St" and field 17 as "12". With no space, pz stays
							// empty, so AddField leaves out field 16.
							int p0 = ParseNumber(GetFieldValue(16));
							TextBuffer pz = new TextBuffer();
							TextBuffer py = new TextBuffer();
							py.Set(GetFieldValue(16));
							int px = py.IndexOf(' ');
							if (px != -1){
								pz.Set(GetFieldValue(16));
								pz.RemoveStart(px+1);
							}
							// A zero from ParseNumber sends field 16 unchanged and leaves out
							// field 17.
							if (p0 == 0)
								AddField(p1,GetFieldName(16),GetFieldValue(16),p3.GetText());
							else {
								py.Clear();
								py.Append(p0);
								AddField(p1,GetFieldName(16),pz.GetText(),p3.GetText());
								AddField(p1,GetFieldName(17),py.GetText(),p3.GetText());
							}
						}
						AddField(p1,GetFieldName(19),GetFieldValue(19),p3.GetText());
						AddField(p1,GetFieldName(20),GetFieldValue(20),p3.GetText());
						AddField(p1,GetFieldName(21),GetFieldValue(21),p3.GetText());
						p1.Append("</billingAddress>\r\n");
					}
					//need to put these after the optional billingAddress to conform to the schema
					p1.Append("      </card>\r\n");
					// AddField leaves out every empty value, so an unset terminal id, field or
					// email writes no element at all.
					AddField(p1,"merchantAccount",GetTerminalId(),p2.GetText());
					AddField(p1,GetFieldName(40),GetFieldValue(40),p2.GetText());
					AddField(p1,GetFieldName(22),GetFieldValue(22),p2.GetText());
					AddField(p1,GetFieldName(13),GetFieldValue(13),p2.GetText());
					// Shopper interaction values 0 to 3 each map to one literal; any other value
					// writes no shopperInteraction element.
					switch (GetAdyenShopperInteraction()) {
						case 0:
						AddField(p1,"shopperInteraction","Ecommerce",p2.GetText());
						break;
						case 1:
						AddField(p1,"shopperInteraction","ContAuth",p2.GetText());
						break;
						case 2:
						AddField(p1,"shopperInteraction","POS",p2.GetText());
						break;
						case 3:
						AddField(p1,"shopperInteraction","Moto",p2.GetText());
						break;
					}
					p1.Append("</ns1:paymentRequest>\r\n");
					break;
				case 2:
				case 3:
				case 5:
					// Blanking the amount for type 5 makes the modificationAmount block below skip
					// that type.
					if (GetTransactionType() == 5) this.SetTransactionAmount("");
					p1.Append("<ns1:modificationRequest>\r\n");
					AddField(p1,"merchantAccount",GetTerminalId(),p2.GetText());
					if (base.LengthOf(this.GetTransactionAmount()) > 0) {
						p1.Append("<modificationAmount xmlns=\"" + p2.GetText() + "\">\r\n");
						AddField(p1,GetFieldName(37),GetFieldValue(37),p3.GetText());
						AddField(p1,GetFieldName(36),GetFieldValue(36),p3.GetText());
						p1.Append("</modificationAmount>\r\n");
					}
					AddField(p1,GetFieldName(42),GetFieldValue(42),p2.GetText());
					p1.Append("</ns1:modificationRequest>\r\n");
					break;
				default :
					throw new CodedException(511,"Invalid transaction type for this gateway.");
			} 

  
			// The closing tag uses the value of field 35 again, so it matches the body element
			// opened before the switch.
			p1.Append("    </"+GetFieldValue(35));
			p1.Append(">\r\n");

			p1.Append("  </soap:Body>\r\n");
			p1.Append("</soap:Envelope>\r\n");
			SetRequestContentType("application/soap+xml");
			SetRequestBody(p1.GetText());
			SetOrbitalTxRefIdx(GetMerchantLogin());
			SetAuthUser(GetApplePayData());
				
			// A CodedException from the request is caught and dropped, so ProcessAdditionalData
			// still runs on the current response data.
			try {ExecuteRequest();} catch(CodedException mr){}

			ProcessAdditionalData(response.GetData());
			return r;
		}

		/// <summary>
		/// Writes "&lt;" + p0 + " " + py + "\"&gt;" + pz + "&lt;/" + p0 + "&gt;" with the value pz
		/// appended as-is. It writes nothing and returns 0 when pz is empty.
		/// </summary>
		private int AddField(TextBuffer p1, String p0, String pz, String py) {
			int r = 0;			
			if (base.LengthOf(pz) == 0) return 0;
			p1.Append("<"+p0);
			p1.Append(" "+py);
			p1.Append("\">");
			p1.Append(pz);
			p1.Append("</"+p0);
			p1.Append(">\r\n");
			return r;
		}

		/// <summary>
		/// Passes the whole reply to AddPathSegment, then sets approval before reading
		/// additionalData, so the additionalData entries cannot change the approval result.
		/// </summary>
		private int ProcessAdditionalData(String p8){
			int r = 0;
			AddPathSegment(p8);
			MarkupParser o8;
			
			// The processor code is moved into the code only when the code is empty, so code ""
			// with processor code "X" becomes code "X" with processor code "".
			if (base.LengthOf(response.GetCode()) == 0 && base.LengthOf(response.GetProcessorCode()) > 0) {
				response.SetCode(response.GetProcessorCode());
				response.SetProcessorCode("");
			}
			
			SetApprovedFlag();
			
			//Get the AvsResult, CvcResult and RefusalReasonRaw if they exist in the additionalData field.
			o8 = new MarkupParser(null,new object());
			try {
				o8.ResetParser();
				o8.SetBuildTree(true);
				o8.WriteString(p8);
				// Walks the additionalData children 1..N (1-based), reading each key and then its
				// sibling value through the relative path. Only the keys avsResult, cvcResult and
				// refusalReasonRaw are copied. A CodedException anywhere stops the walk and is
				// dropped, keeping the values already set.
				o8.ValidatePath("/Envelope/Body/[1]/[1]/additionalData");
				int pq = o8.GetCurrentLength();
				for(int p9=1 ;p9<= pq; p9++) {
					TextBuffer pp = new TextBuffer();
					TextBuffer pn = new TextBuffer();
					TextBuffer pl = new TextBuffer();
					pp.Set("/Envelope/Body/[1]/[1]/additionalData/["); pp.Append(p9); pp.Append("]/key");
					o8.ValidatePath(pp.GetText());
					pn.Set(o8.GetCurrentValue());
					o8.ValidatePath("../value");
					pl.Set(o8.GetCurrentValue());
					if (pn.EqualsText("avsResult")) response.SetAvsResult(pl.GetText());
					else if (pn.EqualsText("cvcResult")) response.SetCvvResult(pl.GetText());
					else if (pn.EqualsText("refusalReasonRaw")) response.SetErrorText(pl.GetText());
				}
			}
			catch (CodedException mr) {
			}
			return r;
		}		

		/// <summary>
		/// Type 5 blanks the amount. Types 0 and 1 that have GetApplePayData text clear the card
		/// data and send opaque descriptor and value fields instead. It then adds fields, sends,
		/// parses the delimited reply, optionally checks an MD5 digest, and returns 0.
		/// </summary>
		protected internal int PrepareHashedRequest() {
			int r= 0;

			if (GetTransactionType() == 5) {
				this.SetTransactionAmount("");
			}
			else if ((GetTransactionType() == 1 || GetTransactionType() == 0) && base.LengthOf(GetApplePayData()) > 0) {
				CardData.Clear();		
				// The descriptor falls back to the fixed literal when GetApplePayDescriptor is
				// empty.
				AddFormField("x_opaque_data_descriptor", (base.LengthOf(GetApplePayDescriptor()) > 0) ? GetApplePayDescriptor() : "COMMON.APPLE.INAPP.PAYMENT");
				AddFormField("x_opaque_data_value", GetApplePayData());
			}

			AddRequestFields(false);
			// Retail requests send market type "2", and the terminal type as device type,
			// defaulting to "4" when empty.
			if (isRetail) {
				AddFormField("x_market_type", "2");
				AddFormField("x_device_type",(base.LengthOf(GetTerminalType()) > 0) ? GetTerminalType() : "4");
			}

			AddLevel2Fields(false);

			// Each line item adds its own x_line_item field, so several fields share that name.
			// Its six values are joined by "<|>" in this order: product code, name, description,
			// quantity, unit cost and taxable flag, e.g. "P1<|>Pen<|>Blue<|>2<|>1.50<|>" followed
			// by the flag text.
			if (level3Aggregate.GetLength() > 0) {
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());
				for (int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
					TextBuffer pa = new TextBuffer();
					TextBuffer pf = new TextBuffer();
					pf.Append(lineItems.GetProductCode(p9));	//ID
					pf.Append("<|>");
					pf.Append(lineItems.GetName(p9));		//Name
					pf.Append("<|>");
					pf.Append(lineItems.GetDescription(p9));		//Description
					pf.Append("<|>");
					pa.Clear();
					pa.Append(lineItems.GetQuantity(p9));			//Qty
					pf.Append(pa.GetText());
					pf.Append("<|>");
					pf.Append(lineItems.GetUnitCost(p9));		//UnitPrice
					pf.Append("<|>");
					pf.Append(BuildLevel2Flag(lineItems.IsTaxable(p9)));	//TaxExempt
					AddFormField("x_line_item",pf.GetText());
				}
			}

			ExecuteOrSend();
			// The delimiter defaults to ','. When x_delim_char appears among the extra fields, the
			// first character of its last value is used instead. If that character is '\0', ',' is
			// used again.
			char pc = ',';
			for (int p9 = 0; p9 < ExtraFieldNames.GetCount(); p9++) {
				if (CompareOrdinal("x_delim_char", ExtraFieldNames.GetItemText(p9)) == 0) {
					TextBuffer pa = new TextBuffer();
					pa.Set(ExtraFieldValues.GetItemText(p9));
					pc = pa.CharAt(0);
				}
			}
			if (pc == '\0') pc = ',';
			AddCharField(response.GetData(), pc, true);

			// The digest is the MD5 hex of secret, merchant login, transaction id and amount,
			// joined with no separators. It is compared case-sensitively with FormKeys item 37,
			// and a mismatch throws 542. It runs after parsing because it needs the returned
			// transaction id.
			if (base.LengthOf(GetHashSecret()) > 0) {
				HashBuilder pg = new HashBuilder();
				pg.SetText(GetHashSecret());
				pg.AppendText(GetMerchantLogin());
				pg.AppendText(response.GetTransactionId());
				pg.AppendText(this.GetTransactionAmount());
				pg.ComputeMd5();
				pg.EncodeHex();
				if (CompareOrdinal(pg.GetText(), FormKeys.GetItemText(37)) != 0) throw new CodedException(542, "Hash data returned from server differs from computed hash. (Use Config method to add HASHVALUE).");
			}

			return r;
		}

		/// <summary>
		/// Builds the profile-transaction XML, posts it and parses directResponse as
		/// comma-separated values. When a CodedException is thrown, the ErrorResponse fields are
		/// read instead and the exception is rethrown unless its code is 207. It returns 0.
		/// </summary>
		protected internal int CreateCustomerProfileTransaction() {
			int r = 0;
			TextBuffer p2 = new TextBuffer();
			TextBuffer p3 = new TextBuffer();
			// level2Data is reset on every call, so the tax, shipping and duty names and
			// descriptions come only from this call's aggregate.
			level2Data.Reset();

			if (base.LengthOf(this.GetLevel2Aggregate()) > 0) {
				 level2Data.ReadXml(this.GetLevel2Aggregate());
			}


			p2.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n");
			p2.Append("<createCustomerProfileTransactionRequest xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");
			p2.Append("<merchantAuthentication>\n");
			Encoder.WriteElement(p2,GetFieldName(0),GetFieldValue(0));			//MerchantLogin
			Encoder.WriteElement(p2,GetFieldName(1),GetFieldValue(1));			//MerchantPassword
			p2.Append("\n</merchantAuthentication>\n");

			Encoder.WriteElement(p2,GetFieldName(38),GetFieldValue(38));			//Session

			p2.Append("\n<transaction>\n");
			
			p2.Append("<"+GetFieldValue(35));			//RequestType
			p2.Append(">\n");

			if (GetTransactionType() != 5) {
				Encoder.WriteElement(p2,GetFieldName(36),GetFieldValue(36));			//Amount

				// Tax, shipping and duty each use p3 as scratch: a level 2 amount plus special
				// name and description values, wrapped in one element. p3 is cleared between them
				// so the blocks do not mix.
				p3.Clear();
				Encoder.WriteElement(p3,GetLevel2FieldName(1),GetLevel2FieldValue(1));			//Amount
				Encoder.WriteElement(p3,"name",level2Data.FindSpecialValue("tax_name"));			//Name
				Encoder.WriteElement(p3,"description",level2Data.FindSpecialValue("tax_description"));			//Description
				Encoder.WriteElement(p2,"tax",p3.GetText());
				p3.Clear();

				Encoder.WriteElement(p3,GetLevel2FieldName(6),GetLevel2FieldValue(6));			//Amount
				Encoder.WriteElement(p3,"name",level2Data.FindSpecialValue("shipping_name"));			//Name
				Encoder.WriteElement(p3,"description",level2Data.FindSpecialValue("shipping_description"));			//Description
				Encoder.WriteElement(p2,"shipping",p3.GetText());
				p3.Clear();

				Encoder.WriteElement(p3,GetLevel2FieldName(5),GetLevel2FieldValue(5));			//Amount
				Encoder.WriteElement(p3,"name",level2Data.FindSpecialValue("duty_name"));			//Name
				Encoder.WriteElement(p3,"description",level2Data.FindSpecialValue("duty_description"));			//Description
				Encoder.WriteElement(p2,"duty",p3.GetText());

				// Each item gets its own lineItems wrapper, holding level 3 fields 6, 2, 3, 0, 5
				// and 10 in that order.
				if (level3Aggregate.GetLength() > 0) {
					lineItems.LoadLevel3Xml(level3Aggregate.GetText());
					for(int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
						p2.Append("\n<lineItems>\n");
						Encoder.WriteElement(p2,GetLevel3FieldName(6),GetLevel3FieldValue(p9,6));			//ID
						Encoder.WriteElement(p2,GetLevel3FieldName(2),GetLevel3FieldValue(p9,2));			//Name
						Encoder.WriteElement(p2,GetLevel3FieldName(3),GetLevel3FieldValue(p9,3));			//Description
						Encoder.WriteElement(p2,GetLevel3FieldName(0),GetLevel3FieldValue(p9,0));			//Qty
						Encoder.WriteElement(p2,GetLevel3FieldName(5),GetLevel3FieldValue(p9,5));			//UnitPrice
						Encoder.WriteElement(p2,GetLevel3FieldName(10),GetLevel3FieldValue(p9,10));			//Taxable

						p2.Append("\n</lineItems>\n");
					}
				}
			}


			Encoder.WriteElement(p2,"customerProfileId",GetAuthNetCIMProfileId());							//CustomerProfileId
			Encoder.WriteElement(p2,"customerPaymentProfileId",GetAuthNetCIMPaymentProfileId());					//CustomerPaymentProfileId
			Encoder.WriteElement(p2,"customerShippingAddressId",GetAuthNetCIMShippingAddressId());					//CustomerShippingAddressId

			// Types 2 and 5 send only the transaction id. Other types send an order element; type
			// 3 then adds the transaction id, and the remaining types add installment,
			// recurringBilling and field 5.
			if (GetTransactionType() == 2 || GetTransactionType() == 5) {
				Encoder.WriteElement(p2,GetFieldName(42),GetFieldValue(42));			//TransId
			}
			else {
				p3.Clear();
				Encoder.WriteElement(p3,GetFieldName(40),GetFieldValue(40));			//InvoiceNumber
				Encoder.WriteElement(p3,GetFieldName(39),GetFieldValue(39));			//Description
				Encoder.WriteElement(p3,GetLevel2FieldName(0),GetLevel2FieldValue(0));			//PurchaseOrderNumber
				Encoder.WriteElement(p2,"order",p3.GetText());

				if (GetTransactionType() == 3) {
					Encoder.WriteElement(p2,GetFieldName(42),GetFieldValue(42));			//TransId
				}
				else {
					Encoder.WriteElement(p2,GetLevel2FieldName(2),GetLevel2FieldValue(2));			//Installment
					Encoder.WriteElement(p2,"recurringBilling",FindExtraFieldValue("recurringBilling"));			//RecurringBilling
					Encoder.WriteElement(p2,GetFieldName(5),GetFieldValue(5));
				}
			}


			// Type 6 also adds field 41 after the type-specific elements.
			if (GetTransactionType() == 6) {
				Encoder.WriteElement(p2,GetFieldName(41),GetFieldValue(41));			//Approval code
			}

			p2.Append("\n</"+GetFieldValue(35));			//RequestType
			p2.Append(">\n");

			p2.Append("</transaction>\n");
			p2.Append("</createCustomerProfileTransactionRequest>");

			SetRequestContentType("text/xml");

			SetRequestBody(p2.GetText());

			MarkupParser o8 = new MarkupParser(null,new object());
			p3.Clear();
			// ExecuteRequest sits inside the try, so a CodedException from sending or from reading
			// directResponse moves to the ErrorResponse parsing below.
			try {
				ExecuteRequest();
				o8.SetBuildTree(true);
				o8.WriteString(response.GetData());

				o8.ValidatePath("/createCustomerProfileTransactionResponse/directResponse");
				p3.Set(o8.GetCurrentValue());

				AddCharField(p3.GetText(),',',true);
			}
			catch (CodedException p1) {
				o8.SetBuildTree(true);
				o8.WriteString(response.GetData());

				o8.ValidatePath("/ErrorResponse/messages/resultCode");
				OnFieldParsed(0,o8.GetCurrentValue());
				o8.ValidatePath("/ErrorResponse/messages/message/text");
				OnFieldParsed(10,o8.GetCurrentValue());
				o8.ValidatePath("/ErrorResponse/messages/message/code");
				OnFieldParsed(9,o8.GetCurrentValue());

				// Error code 207 is absorbed, and the method returns normally with the error
				// fields set; every other code is rethrown after those fields are filled.
				if (p1.ErrorCode() != 207)
					throw p1;
			}

			return r;
		}

		/// <summary>
		/// Turns on writing of empty elements in the shared Encoder and leaves it on for later
		/// callers. An empty merchant login or password throws 511 before anything is built. It
		/// returns 0.
		/// </summary>
		protected internal int BuildCreateTransactionRequest() {
			int r = 0;
			
			Encoder.SetWriteEmpty(true);

			if (base.LengthOf(GetFieldValue(0)) == 0) throw new CodedException(511,"Authorize.Net requires the MerchantLogin property to be specified.");
			if (base.LengthOf(GetFieldValue(1)) == 0) throw new CodedException(511,"Authorize.Net requires the MerchantPassword property to be specified.");

			TextBuffer p2 = new TextBuffer();
			TextBuffer p3 = new TextBuffer();

			p2.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>\r\n");
			p2.Append("<createTransactionRequest xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");
			p2.Append("<merchantAuthentication>\n");
			Encoder.WriteElement(p2,GetFieldName(0),GetFieldValue(0));			//MerchantLogin
			Encoder.WriteElement(p2,GetFieldName(1),GetFieldValue(1));			//MerchantPassword
			p2.Append("</merchantAuthentication>\n");

			Encoder.WriteElement(p2,GetFieldName(38),GetFieldValue(38));			//Session

			p2.Append("<transactionRequest>\n");
			
			Encoder.WriteElement(p2,GetFieldName(35),GetFieldValue(35));			//RequestType

			// Type 5 skips amount and payment and sends the split tender id if one is set,
			// otherwise the transaction id. Every other type sends the amount and then its switch
			// case; a type with no case gets only the amount.
			if (GetTransactionType() != 5) {
				Encoder.WriteElement(p2,GetFieldName(36),GetFieldValue(36));			//Amount

				switch (GetTransactionType()) {
					// Type 7 rejects retail mode and requires the amount to equal "0.00" (compared
					// ignoring case), otherwise it throws 511. It sends card number, expiry, and
					// fields 16 and 20 in billTo.
					case 7 : 
						if (isRetail) throw new CodedException(511,"This method does not apply to Retail (Card Present) transactions.");
				        if (CompareIgnoreCase(GetTransactionAmount(),"0.00") != 0) throw new CodedException(511,"Transaction amount should be set to '0.00' when calling AVSOnly.");	
						p2.Append("<payment>\n");
						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
						Encoder.WriteElement(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
						Encoder.WriteElement(p2,"creditCard",p3.GetText());
						p2.Append("</payment>\n");

						p2.Append("<billTo>\n");
						Encoder.WriteElement(p2,GetFieldName(16),GetFieldValue(16));
						Encoder.WriteElement(p2,GetFieldName(20),GetFieldValue(20));
						p2.Append("</billTo>\n");
						break;
					// Retail sends track 1 when present, else track 2; with neither, an empty
					// trackData element is written. Non-retail sends card number and expiry. Only
					// type 3 adds the transaction id.
					case 3 :
					case 4 :
						p2.Append("<payment>\n");
						if (isRetail) {
							p2.Append("<trackData>\n");
							if (CardData.HasTrack1())
								Encoder.WriteElement(p2,GetFieldName(9),GetFieldValue(9));			//Track1 Data
							else if (CardData.HasTrack2())
								Encoder.WriteElement(p2,GetFieldName(10),GetFieldValue(10));			//Track2 Data
							p2.Append("</trackData>\n");
						}
						else {
							p3.Clear();
							Encoder.WriteElement(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
							Encoder.WriteElement(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
							Encoder.WriteElement(p2,"creditCard",p3.GetText());
						}
						p2.Append("</payment>\n");
						if (this.GetTransactionType() == 3)
							Encoder.WriteElement(p2,GetFieldName(42),GetFieldValue(42));			//TransId
						break;
					// A stored split tender id takes the place of the transaction id. Invoice
					// number and description go in the order element.
					case 2:
						if (authNetSplitTenderId.GetLength() > 0)
							Encoder.WriteElement(p2,"splitTenderId",GetAuthNetSplitTenderId());			//SplitTenderId
						else
							Encoder.WriteElement(p2,GetFieldName(42),GetFieldValue(42));			//TransId
						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(40),GetFieldValue(40));   //InvoiceNumber	
						Encoder.WriteElement(p3,GetFieldName(39),GetFieldValue(39));   //Description
						Encoder.WriteElement(p2,"order",p3.GetText());
						break;

					case 6 :
						p2.Append("<payment>\n");
						if (isRetail) {
							p2.Append("<trackData>\n");
							if (CardData.HasTrack1())
								Encoder.WriteElement(p2,GetFieldName(9),GetFieldValue(9));			//Track1 Data
							else if (CardData.HasTrack2())
								Encoder.WriteElement(p2,GetFieldName(10),GetFieldValue(10));			//Track2 Data
							p2.Append("</trackData>\n");
						}
						else {
							p3.Clear();
							Encoder.WriteElement(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
							Encoder.WriteElement(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
							Encoder.WriteElement(p2,"creditCard",p3.GetText());
						}
						p2.Append("</payment>\n");

						Encoder.WriteElement(p2,GetFieldName(41),GetFieldValue(41));			//Approval Code	

						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(40),GetFieldValue(40));			//InvoiceNumber	
						Encoder.WriteElement(p3,GetFieldName(39),GetFieldValue(39));			//Description
						Encoder.WriteElement(p2,"order",p3.GetText());
						break;

					// Types 0 and 1 write payment (keyed cards also send the card code), an
					// optional split tender id, order, line items, level 2 tax, duty and shipping,
					// customer, billTo and shipTo, in that order.
					case 0:
					case 1:
						p2.Append("<payment>\n");
						if (isRetail) {
							p2.Append("<trackData>\n");
							if (CardData.HasTrack1())
								Encoder.WriteElement(p2,GetFieldName(9),GetFieldValue(9));			//Track1 Data
							else if (CardData.HasTrack2())
								Encoder.WriteElement(p2,GetFieldName(10),GetFieldValue(10));			//Track2 Data
							p2.Append("</trackData>\n");
						}
						else {
							p3.Clear();
							Encoder.WriteElement(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
							Encoder.WriteElement(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
							Encoder.WriteElement(p3,GetFieldName(5),GetFieldValue(5));			//CardCode
							Encoder.WriteElement(p2,"creditCard",p3.GetText());
						}
						p2.Append("</payment>\n");
						if (authNetSplitTenderId.GetLength() > 0)
							Encoder.WriteElement(p2,"splitTenderId",GetAuthNetSplitTenderId());			//SplitTenderId
						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(40),GetFieldValue(40));   //InvoiceNumber	
						Encoder.WriteElement(p3,GetFieldName(39),GetFieldValue(39));   //Description
						Encoder.WriteElement(p2,"order",p3.GetText());

						// A single lineItems wrapper holds one lineItem per item, each with level
						// 3 fields 6, 2, 3, 0 and 5.
						if (base.LengthOf(this.GetLevel3Aggregate()) > 0) {
							lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());
							TextBuffer p0;
							p2.Append("<lineItems>\n");
							for(int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
								p0 = new TextBuffer();
								Encoder.WriteElement(p0,GetLevel3FieldName(6),GetLevel3FieldValue(p9,6));			//ID
								Encoder.WriteElement(p0,GetLevel3FieldName(2),GetLevel3FieldValue(p9,2));			//Name
								Encoder.WriteElement(p0,GetLevel3FieldName(3),GetLevel3FieldValue(p9,3));			//Description
								Encoder.WriteElement(p0,GetLevel3FieldName(0),GetLevel3FieldValue(p9,0));			//Qty
								Encoder.WriteElement(p0,GetLevel3FieldName(5),GetLevel3FieldValue(p9,5));			//UnitPrice
								Encoder.WriteElement(p2,"lineItem",p0.GetText());
							}
							p2.Append("</lineItems>\n");
						}

						TextBuffer p5 = new TextBuffer();

						// Level 2 data is read into level2Data here only when the aggregate is
						// non-empty; otherwise these elements are left out.
						if (base.LengthOf(this.GetLevel2Aggregate()) > 0) {
							level2Data.ReadXml(this.GetLevel2Aggregate());
							p5.Clear();
							Encoder.WriteElement(p5,GetLevel2FieldName(1),GetLevel2FieldValue(1));			//Tax
							Encoder.WriteElement(p2,"tax",p5.GetText());
							p5.Clear();
							Encoder.WriteElement(p5,GetLevel2FieldName(5),GetLevel2FieldValue(5));			//Duty
							Encoder.WriteElement(p2,"duty",p5.GetText());
							p5.Clear();
							Encoder.WriteElement(p5,GetLevel2FieldName(6),GetLevel2FieldValue(6));			//Shipping		 
							Encoder.WriteElement(p2,"shipping",p5.GetText());
							Encoder.WriteElement(p2,GetLevel2FieldName(2),GetLevel2FieldValue(2));			//Installment
							Encoder.WriteElement(p2,GetLevel2FieldName(0),GetLevel2FieldValue(0));			//PurchaseOrderNumber
						}					

						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(13),GetFieldValue(13));			//Email
						Encoder.WriteElement(p3,GetFieldName(22),GetFieldValue(22));			//EmailReceipt
						Encoder.WriteElement(p2,"customer",p3.GetText());

						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(14),GetFieldValue(14));
						Encoder.WriteElement(p3,GetFieldName(15),GetFieldValue(15));
						Encoder.WriteElement(p3,GetFieldName(16),GetFieldValue(16));
						Encoder.WriteElement(p3,GetFieldName(18),GetFieldValue(18));
						Encoder.WriteElement(p3,GetFieldName(19),GetFieldValue(19));
						Encoder.WriteElement(p3,GetFieldName(20),GetFieldValue(20));
						Encoder.WriteElement(p3,GetFieldName(21),GetFieldValue(21));
						Encoder.WriteElement(p3,GetFieldName(23),GetFieldValue(23));
						Encoder.WriteElement(p3,GetFieldName(24),GetFieldValue(24));
						Encoder.WriteElement(p2,"billTo",p3.GetText());

						p3.Clear();
						Encoder.WriteElement(p3,GetFieldName(25),GetFieldValue(25));
						Encoder.WriteElement(p3,GetFieldName(26),GetFieldValue(26));
						Encoder.WriteElement(p3,GetFieldName(27),GetFieldValue(27));
						Encoder.WriteElement(p3,GetFieldName(29),GetFieldValue(29));
						Encoder.WriteElement(p3,GetFieldName(30),GetFieldValue(30));
						Encoder.WriteElement(p3,GetFieldName(31),GetFieldValue(31));
						Encoder.WriteElement(p3,GetFieldName(32),GetFieldValue(32));
						
						Encoder.WriteElement(p2,"shipTo",p3.GetText());
						break;
				}
			}
			else {
				if (authNetSplitTenderId.GetLength() > 0)
					Encoder.WriteElement(p2,"splitTenderId",GetAuthNetSplitTenderId());			//SplitTenderId
				else 
					Encoder.WriteElement(p2,GetFieldName(42),GetFieldValue(42));			//TransId
			}

			// The retail block follows the type-specific part for every type, including type 5; an
			// empty terminal type gives device type "4".
			if (isRetail) {
				p3.Clear();
				Encoder.WriteElement(p3,"marketType","2");
				Encoder.WriteElement(p3,"deviceType",(base.LengthOf(GetTerminalType()) > 0) ? GetTerminalType() : "4");

				Encoder.WriteElement(p2,"retail",p3.GetText());
			}

			// transactionSettings always holds exactly two setting entries, built from the names
			// and values of fields 43 and 44.
			p2.Append("<transactionSettings>\n");			

			p3.Clear();
			Encoder.WriteElement(p3,"settingName",GetFieldName(43));
			Encoder.WriteElement(p3,"settingValue",GetFieldValue(43));
			Encoder.WriteElement(p2,"setting",p3.GetText());

			p3.Clear();
			Encoder.WriteElement(p3,"settingName",GetFieldName(44));
			Encoder.WriteElement(p3,"settingValue",GetFieldValue(44));
			Encoder.WriteElement(p2,"setting",p3.GetText());

			p2.Append("</transactionSettings>\n");			
			p2.Append("<userFields>\n");			
			// Every extra field becomes one userField name/value pair, in list order.
			for (int p9 = 0; p9 < ExtraFieldNames.GetCount(); p9++) {
				p3.Clear();
				Encoder.WriteElement(p3,"name",this.GetExtraFieldName(p9));
				Encoder.WriteElement(p3,"value",this.GetExtraFieldValue(p9));
				Encoder.WriteElement(p2,"userField",p3.GetText());
			}
			p2.Append("</userFields>\n");			

			p2.Append("</transactionRequest>\n");
			p2.Append("</createTransactionRequest>");
			
			SetRequestContentType("text/xml");		
			SetRequestBody(p2.GetText());
			ExecuteRequest();

			AddPathSegment(response.GetData());

			// The returned split tender id is stored for later requests. Any exception while
			// reading it is ignored, so the earlier stored value remains.
			try { SetAuthNetSplitTenderId(GetProperty("/createTransactionResponse/transactionResponse/splitTenderId")); } catch (System.Exception p4) {}

			return r;
		}

		

		/// <summary>
		/// Sends form fields with level 2 data and, if present, level 3 data, then parses the
		/// name=value reply. It returns 0.
		/// </summary>
		protected internal int SubmitCapture() {
			int r = 0;

			AddRequestFields(false);
			AddLevel2Fields(false);

			if (level3Aggregate.GetLength() > 0) {
				TextBuffer p3 = new TextBuffer();
				p3.Clear();
				// The purchasing-level field name depends on the type: type 4 uses the
				// credit-service name and every other type uses the capture-service name.
				AddFormField((GetTransactionType() == 4) ? "ccCreditService_purchasingLevel" : "ccCaptureService_purchasingLevel", "3");
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());
				for (int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
					for (int p8 = 0; p8 < base.LineItemFieldMap.GetCount(); p8++) {
						if (base.LengthOf(GetLevel3FieldValue(p9,p8)) > 0) {
							// The field name is the level 3 name followed by the 1-based item
							// number, so name "desc" at index 0 gives "desc1". Empty values are
							// skipped, and the special fields follow all items.
							p3.Set(GetLevel3FieldName(p8));
							p3.Append(p9 + 1);
							AddFormField(p3.GetText(),GetLevel3FieldValue(p9,p8));
						}
					}
				}
				for (int p9 = 0; p9 < lineItems.GetSpecialFieldCount(); p9++) {
					AddFormField(lineItems.GetSpecialFieldName(p9), lineItems.GetSpecialFieldValue(p9));
				}
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();
			
			return r;
		}

		/// <summary>
		/// Adds tender_type CARD. A CodedException from sending is ignored, so the reply is still
		/// parsed and written to the response fields. It returns 0.
		/// </summary>
		protected internal int SubmitCardTender() {
			int r = 0;

			AddRequestFields(false);
			AddFormField("tender_type","CARD");
			AddLevel2Fields(false);

			try{ExecuteOrSend();}catch(CodedException mr){}

			AddNameValue(response.GetData());
			response.WriteFields();
			return r;
		}

		/// <summary>
		/// Saves the PAYMENT_TYPE extra value first. When field 12 or 11 is non-empty, it sets
		/// PAYMENT_TYPE to DEBIT and loads the special fields into the extra fields, before the
		/// track and request fields are added.
		/// </summary>
		protected internal int ProcessDebit() {
			int r = 0;
			TextBuffer p9 = new TextBuffer();
			p9.Set(FindExtraFieldValue("PAYMENT_TYPE"));

			if (base.LengthOf(GetFieldValue(12)) > 0 || base.LengthOf(GetFieldValue(11)) > 0) {
				this.AddSpecialField("PAYMENT_TYPE","DEBIT");
				LoadExtraFields(SpecialFields);
			}

			// Track 1 takes priority over track 2. Encrypted tracks send the track text, the
			// GetBluePayPreEncryptedTrackLength value and the KSN; unencrypted tracks send the
			// track text only.
			if (CardData.HasTrack1()) {
				if (CardData.IsEncrypted()) {
					//ENCRYPTED
					AddFormField("TRACK1_ENC",GetFieldValue(9));
					AddFormField("TRACK1_EDL",GetBluePayPreEncryptedTrackLength());
					AddFormField("KSN",GetBluePayKSN());
				}
				else {
					//UNENCRYPTED
					AddFormField("SWIPE",GetFieldValue(9));
				}
			}
			else if (CardData.HasTrack2()) {
				if (CardData.IsEncrypted()) {
					//ENCRYPTED
					AddFormField("TRACK2_ENC",GetFieldValue(10));
					AddFormField("TRACK2_EDL",GetBluePayPreEncryptedTrackLength());
					AddFormField("KSN",GetBluePayKSN());
				}
				else {
					//UNENCRYPTED
					AddFormField("TRACK2",GetFieldValue(10));
				}
			}

			AddRequestFields(false);
			AddLevel2Fields(false);

			// The seal is the MD5 of fields 1, 0, 35, 36, 42, 14 and 4, joined in that order with
			// no separators and sent as uppercase hex. Changing the order changes the seal.
			HashBuilder pe = new HashBuilder();
			pe.AppendText(GetFieldValue(1));
			pe.AppendText(GetFieldValue(0));
			pe.AppendText(GetFieldValue(35));
			pe.AppendText(GetFieldValue(36));
			pe.AppendText(GetFieldValue(42));
			pe.AppendText(GetFieldValue(14));
			pe.AppendText(GetFieldValue(4));
			pe.ComputeMd5();
			pe.EncodeHex();
			pe.MakeUpper();
			AddFormField("TAMPER_PROOF_SEAL",pe.GetText());

			if (base.LengthOf(GetTerminalId()) > 0) {
				AddFormField("USER_ID",GetTerminalId());
			}
			
			// PAYMENT_TYPE is added again as a special field with the value saved at the start,
			// after the extra fields were loaded.
			this.AddSpecialField("PAYMENT_TYPE",p9.GetText());
			// A CodedException from sending is dropped, so CompleteDebit always runs on the
			// current response data.
			try{ExecuteOrSend();}catch(CodedException mr){}
			CompleteDebit(response.GetData());
			
			return r;
		}

		/// <summary>
		/// Parses the reply as name=value pairs. Any code other than "1" (compared ignoring case)
		/// copies the response text and code into the error text and error code.
		/// </summary>
		private int CompleteDebit(String p9) {
			int r = 0;

			AddNameValue(response.GetData());
			response.WriteFields();	
			
			if (CompareIgnoreCase(response.GetCode(),"1") != 0) {
				response.SetErrorText(response.GetText());	
				response.SetErrorCode(response.GetCode());
			}

			return r;
		}

		protected internal int SubmitTaxExemptTransaction() {
			int r = 0;
			// Types 3, 5 and 2 clear card, billing, shipping and description data before any
			// fields are added.
			if (GetTransactionType() == 3 || GetTransactionType() == 5 || GetTransactionType() == 2) {
				CardData.Clear();
				BillingAddressData.ClearFields();
				shippingInfo.Reset();
				this.SetTransactionDesc("");
				if(GetTransactionType() != 2) this.LengthOf("");
			}

			AddRequestFields(false);
			AddLevel2Fields(false);
			// The taxexempt field is added only when GetTaxExempt returns exactly 1.
			if (level2Data.GetTaxExempt() == 1) {
				AddFormField("taxexempt",BuildLevel2Flag(true));			
			}
			this.ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();

			

			return r;
		}
	}
}
