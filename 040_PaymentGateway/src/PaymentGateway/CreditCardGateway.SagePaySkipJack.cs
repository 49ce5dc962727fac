using System;
using System.Text;
using System.Collections;
using System.Security.Cryptography;

namespace PaymentGateway {
	internal partial class CreditCardGateway : GatewayFieldConfigurator {

		protected internal int BuildSignonRequest() {
			int result = 0;
			ValueList dateParts;
			TextBuffer timestamp;
			TextBuffer request;

			if (x(G()) == 0) {
				throw new CodedException(593, "The TransactionId property is required for this gateway.");
			}

			dateParts = new ValueList();
			timestamp = new TextBuffer();
			WriteFixedFields(dateParts, true, true);
			timestamp.E(dateParts.GetItemText(0)); timestamp.E("-"); timestamp.E(dateParts.GetItemText(1)); timestamp.E("-"); timestamp.E(dateParts.GetItemText(2));
			timestamp.E("'T'");
			timestamp.E(dateParts.GetItemText(3)); timestamp.E(":"); timestamp.E(dateParts.GetItemText(4)); timestamp.E(":"); timestamp.E(dateParts.GetItemText(5));

			request = new TextBuffer();

			request.E("<?xml version=\"1.0\"?>\r\n");
			request.E("<?qbmsxml version=\"4.5\"?>\r\n");
			request.E("");
			request.E("<SignonMsgsRq>\r\n<SignonDesktopRq>\r\n");
			Encoder.s(request, "ClientDateTime", timestamp.N());
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			request.E("");

			//body
			request.E("<");
			request.E(Delayed.GetItemText(ab()));
			request.E(">");
			Encoder.s(request, GetFieldName(38), GetFieldValue(38));
			switch (ab()) {
				case 5: // VOID
					Encoder.s(request, GetFieldName(42), GetFieldValue(42));
					Encoder.s(request, GetFieldName(40), GetFieldValue(40));
					Encoder.s(request, GetFieldName(39), GetFieldValue(39));
					break;
				case 2: // CAPTURE
					Encoder.s(request, GetFieldName(42), GetFieldValue(42));
					Encoder.s(request, GetFieldName(36), GetFieldValue(36));
					Encoder.s(request, GetFieldName(39), GetFieldValue(39));
					break;
				case 3: // REFUND
					Encoder.s(request, GetFieldName(42), GetFieldValue(42));
					Encoder.s(request, GetFieldName(40), GetFieldValue(40));
					Encoder.s(request, GetFieldName(36), GetFieldValue(36));
					Level3Data.ReadXml(F());
					Encoder.s(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					Encoder.s(request, GetFieldName(39), GetFieldValue(39));
					break;

				case 0 : case 1 : case 4 : // AUTHONLY | AUTHCAPTURE| CREDIT
					Encoder.s(request, GetFieldName(4), GetFieldValue(4));
					Encoder.s(request, GetFieldName(2), GetFieldValue(2));
					Encoder.s(request, GetFieldName(3), GetFieldValue(3));
					if (cardPresent && ((CardCore)CardData).J()) {
						Encoder.s(request, "IsCardPresent", BuildLevel2Flag(true));
					} else if ( ! cardPresent ) {
						Encoder.s(request, "IsECommerce", BuildLevel2Flag(true));
					}
					Encoder.s(request, GetFieldName(9), GetFieldValue(9));
					Encoder.s(request, GetFieldName(10), GetFieldValue(10));
					Encoder.s(request, GetFieldName(36), GetFieldValue(36));
					Encoder.s(request, GetFieldName(7), GetFieldValue(7));
					if (ab() != 4) {
						Encoder.s(request, GetFieldName(16), GetFieldValue(16));
						Encoder.s(request, GetFieldName(18), GetFieldValue(18));
						Encoder.s(request, GetFieldName(19), GetFieldValue(19));
						Encoder.s(request, GetFieldName(20), GetFieldValue(20));
					}
					Level3Data.ReadXml(F());
					Encoder.s(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					if (ab() != 4) Encoder.s(request, GetFieldName(5), GetFieldValue(5));
					Encoder.s(request, GetFieldName(39), GetFieldValue(39));
					break;
				case 6: // FORCECAPTURE
					if (x(N()) == 0) {
						throw new CodedException(593, "Force transactions require an AuthCode.");
					}
					Encoder.s(request, GetFieldName(4), GetFieldValue(4));
					Encoder.s(request, GetFieldName(2), GetFieldValue(2));
					Encoder.s(request, GetFieldName(3), GetFieldValue(3));
					Encoder.s(request, "IsECommerce", BuildLevel2Flag(true));
					Encoder.s(request, GetFieldName(36), GetFieldValue(36));
					Encoder.s(request, GetFieldName(41), GetFieldValue(41));
					Encoder.s(request, GetFieldName(39), GetFieldValue(39));
					Level3Data.ReadXml(F());
					Encoder.s(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					break;

				default:
					throw new CodedException(511, "Invalid transaction type for this Gateway. Please see help file.");
			}
			request.E("</");
			request.E(Delayed.GetItemText(ab()));
			request.E(">");
			request.E("");

			xA("application/x-qbmsxml");
			xU(request.M());
			ExecuteRequest();

			AddPathSegment(response.GetData());
			if ( x(response.GetCardholderName()) > 0 ) {
				response.CardholderName.E(",");
			}
			try {
				response.CardholderName.E(GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/AVSZip"));
			} catch (CodedException) {
			}

			return result;
		}

		protected internal int BuildSagePayRequest() {
			int result = 0;
			TextBuffer url, work;

			if (sagePayTokenMode != 0 && b(base.FindResponseValue("VPSProtocol"), "3", 1) != 0) {
				throw new CodedException(593, "'VPSProtocol' must be set to version '3.00' or higher.");
			}

			if (ab() == 2) {
				if (ResponseKeys.IndexOfItem("SecurityKey") < 0) throw new CodedException(511, "'SecurityKey' SpecialField must be set.");
			} else if (ab() == 3) { // REFUND
				if (x(N()) == 0) throw new CodedException(511, "You must set an ApprovalCode for SagePay Refund transactions.");
				u("RelatedTXAuthNo", N());
				u("RelatedVPSTxID", ResetState2());
				if (ResponseKeys.IndexOfItem("RelatedSecurityKey") == -1) throw new CodedException(511, "'RelatedSecurityKey' SpecialField must be set.");
				if (ResponseKeys.IndexOfItem("RelatedVendorTXCode") == -1) throw new CodedException(511, "'RelatedVendorTXCode' SpecialField must be set. (InvoiceNumber)");
				b(""); SetCurrencyExponent(""); l("");
			} else if ( ab() ==  4 ) {
				SetCurrencyExponent("");
			} else if ( ab() ==  5 ) {
				SetCurrencyCode("");
				if ( aH() ) {
					Delayed.SetItem(5, "ABORT");
				}
			}

			if (b(base.FindResponseValue("VPSProtocol"), "3", 1) == 0) { // 3.00 Token Fields
				if ( sagePayTokenMode == 1 ) {
					Delayed.SetItem(7, "TOKEN");
					tV(7);
				} else if ( sagePayTokenMode == 2 ) {
					Delayed.SetItem(7, "REMOVETOKEN");
					tV(7);
				} else if ( x(al()) == 0 && (ab() == 0 || ab() == 1) ) {
					u("CreateToken", aG()? "1":"0");
				}
				u("StoreToken", aP()? "1":"0");
				if ( x(al()) > 0 ) {
					if ( x(CardData.E()) > 0 ) {
						u(GetFieldName(5), CardData.E());
					}
					CardData.J();
					u("Token", al());
				}
			}

			AddRequestFields(false);

			work = new TextBuffer();
			url = new TextBuffer();
			url.w(GetMerchantId());
			if (url.N("/")) url.tu(url.F() - 1);
			work.w(GetMerchantId());
			work.Q();
			if (work.N("simulator")) {
				switch (ab()) {
					case 0: // Authonly
					case 1: // Authcapture
						url.E("/VSPDirectGateway.asp");
						break;
					case 2: // Settle 
						url.E("/VSPServerGateway.asp?service=VendorReleaseTx");
						break;
					case 5: // Void or Abort
						url.E("/VSPServerGateway.asp?service=");
						if ( aH() ) {
							url.E("VendorAbortTx");
						} else {
							url.E("VendorVoidTx");
						}
						break;
					case 3: // Refund
						if (b(Delayed.GetItemText(3), "REPEAT") == 0) {
							url.E("/VSPServerGateway.asp?service=VendorRepeatTx");
						} else {
							url.E("/VSPServerGateway.asp?service=VendorRefundTx");
						}
						break;
					case 4: // Refund(with bankdetails)
					case 6: // ForcePayment
						throw new CodedException(593, "TransactionType not supported in Simulator.");
				}
			} else {
				if (work.z("simulator") > 0) {
				} else if (work.z("direct3dcallback.vsp") > 0) {
				} else {
					url.E("/gateway/service/");
					switch (ab()) {
						case 0: // Authonly
						case 1: // Authcapture
							url.E("vspdirect-register.vsp");
							break;
						case 2: // Settle 
							url.E("release.vsp");
							break;
						case 5: // Void or Abort
							if ( aH() ) {
								url.E("abort.vsp");
							} else {
								url.E("void.vsp");
							}
							break;
						case 4: // Refund(with bankdetails)
							url.E("directrefund.vsp");
							break;
						case 3:
							if (b(Delayed.GetItemText(3), "REPEAT") == 0) {
								url.E("repeat.vsp");
							} else {
								url.E("refund.vsp");
							}
							break;
						case 6: // ForcePayment
							url.E("manualpayment.vsp");
							break;
						case 7: // Token Transaction
							if ( sagePayTokenMode == 1 ) { // CreateToken
								url.E("directtoken.vsp");
							} else if ( sagePayTokenMode == 2 ) { // RemoveToken
								url.E("removetoken.vsp");
							}
							break;
					}
				}
			}
			base.SetMerchantId(url.N());

			if (x(Ns()) > 0) {
				u("IssueNumber", Ns());
			}
			if (x(Na()) > 0 || x(NF()) > 0) {
				work.s();
				work.w(Na());
				work.E(NF());
				u("StartDate", work.N());
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());
			tW(GetProperty("Token"));

			tokenBuilder.K();
			response.WriteFields();

			Delayed.SetItem(5, "VOID");
			Delayed.SetItem(7, "NULL");

			return result;
		}

		protected internal int ParseFieldResponse() {
			int result = 0;

			AddRequestFields(false);
			AddLevel2Fields(false);
			ExecuteOrSend();

			if ( x(response.GetData()) == 0 ) {
				throw new CodedException(513, "No response received from server.");
			}
			if (x(response.GetData()) < 57) {
				throw new CodedException(512, "Server response truncated.");
			}

			for (int i = 0; i < Queue.GetCount(); i++) {
				if (b(Queue.GetItemText(i), "NULL") != 0) {
					TextBuffer field = new TextBuffer();
					field.w(response.GetData());
					StringTokenizer tokenizer = new StringTokenizer();
					tokenizer.SetSource(Queue.GetItemText(i), ",");
					TextBuffer token = new TextBuffer();
					int start = 0;
					int end = 0;
					token.w(tokenizer.NextToken());
					start = token.W();
					token.w(tokenizer.NextToken());
					if (token.K("FS")) {
						end = field.tE('\x001C');
						if (end == -1) end = field.F();
					} else end = start + token.W();
					field.a(start, end);
					OnFieldParsed(i, field.N());
				}
			}

			this.SetApprovedFlag();
			return result;
		}

		protected internal int ParseCommaResponse() {
			int result = 0;
			AddRequestFields(false);
			ExecuteOrSend();
			AddCharField(response.GetData(), ',', true);
			return result;
		}

		protected internal int BuildSkipJackRequest() {
			int result = 0;
			TextBuffer buffer;
			FieldBag bag;
			TextBuffer header, values;
			int lineBreak;
			ValueList headerFields, valueFields;
			TextBuffer status;
			int j, m;

			if ( (ab() == 3 || ab() == 5) && x(GetTerminalId()) == 0 ) {
				throw new CodedException(593, "SkipJack gateway requires TerminalID to be specified when performing a Refund or Void.");
			}

			buffer = new TextBuffer();
			buffer.w(GetMerchantId());
			buffer.Q();
			if (buffer.N("evolvcc.dll")) {
				buffer.w(GetMerchantId());
				if (ab() == 0) buffer.E("?AuthorizeAPI");
				else if (ab() == 5 || ab() == 3) buffer.E("?SJAPI_TransactionChangeStatusRequest");
			}
			
			base.SetMerchantId(buffer.N());

			if (ab() == 3) {// REFUND
				CardData.J();
			} else if (ab() == 5) {
				SetCurrencyCode("");
			}

			AddRequestFields(false);
			if (cardPresent && !((CardCore)CardData).J()) {
				buffer.s(); buffer.w(CardData.p());
				if (buffer.G("%")) buffer.tY(1);
				u("Trackdata", buffer.N());
			}
			if (x(GetTerminalId()) > 0) {
				u("szDeveloperSerialNumber", GetTerminalId());
			}
			if (ab() == 5 || ab() == 3) {
				u("szSerialNumber", GetFieldValue(0));
				if (ab() == 5) {
					u("szDesiredStatus", "DELETE");
				} else if (ab() == 3) {
					u("szDesiredStatus", "CREDIT");
					u("szAmount", Q());
				}
			} else {
				if (ResponseKeys.IndexOfItem("orderstring") < 0) {
					buffer.s();
					buffer.w("TOTAL~Total~"); buffer.E(Q()); buffer.E("~1~N~||");
					u("orderstring", buffer.N());
				}
			}

			ExecuteOrSend();
			buffer.s();

			bag = new FieldBag();
			header = new TextBuffer();
			values = new TextBuffer();
			bag.r(response.GetData());
			buffer.r('\r'); buffer.r('\n');
			lineBreak = bag.E(buffer.N());
			if (lineBreak == -1) {
				buffer.s(); buffer.r('\r');
				lineBreak = bag.E(buffer.N());
			}
			if (lineBreak == -1) {
				buffer.s(); buffer.r('\n');
				lineBreak = bag.E(buffer.N());
			}
			if (lineBreak == -1) throw new CodedException(519, "Invalid response received which could not be parsed.");

			bag.r(response.GetData());
			bag.F(0, lineBreak);
			header.w(bag.V());
			bag.r(response.GetData());
			bag.b(lineBreak + 1);
			values.w(bag.V());

			headerFields = new ValueList();
			valueFields = new ValueList();
			ParseQuotedFields(header.N(), headerFields);
			ParseQuotedFields(values.N(), valueFields);

			if (ab() == 5 || ab() == 3) {
				status = new TextBuffer();
				status.w(headerFields.GetItemText(1));
				if (status.K("0")) {
					this.OnFieldParsed(0, valueFields.GetItemText(3));
					this.OnFieldParsed(1, valueFields.GetItemText(4));
					this.OnFieldParsed(2, status.N());
					this.OnFieldParsed(3, valueFields.GetItemText(6));
					this.OnFieldParsed(6, valueFields.GetItemText(5));
				} else {
					this.OnFieldParsed(9, status.N());
					this.OnFieldParsed(10, values.N());
				}
			} else {
				for (j = 0; j < headerFields.GetCount(); j++) {
					for (m = 0; m < Queue.GetCount(); m++) {
						if (b(Queue.GetItemText(m), headerFields.GetItemText(j)) == 0) {
							OnFieldParsed(m, valueFields.GetItemText(j));
						}
					}
				}
			}
			this.SetApprovedFlag();

			return result;
		}

		private int ParseQuotedFields(string line, ValueList fields) { int result = 0;
			TextBuffer text = new TextBuffer();
			int open = -1;
			int close = -1;
			text.w(line);
			while (close < text.F()) {
				open = text.R('"', close + 1);
				if ( open == -1) break;
				close = text.R('"', open + 1);
				if ( close == -1) break;
				text.a(open + 1, close);
				fields.AddString(text.N());
				text.w(line);
			}
			
			return result;
		}
		
		protected internal int BuildSterlingRequest() {
			int result = 0;
			TextBuffer xml;
			TextBuffer billing, shipping;
			int i;
			ValueList specialValues, specialNames;
			TextBuffer products, mpi;
			int item;
			MarkupParser parser;

			if (x(GetFieldValue(0)) == 0) {
				throw new CodedException(593, "You must set the MerchantLogin property (Sterling XML 'SECURENETID') for the Sterling gateway.");
			}
			if (x(G()) == 0) {
				throw new CodedException(593,"You must set the TransactionId property (Sterling XML 'OrderId') for the Sterling gateway.");
			}

			xml = new TextBuffer();
			xml.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			xml.E("<TRANSACTION xmlns:i=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns=\"http://gateway.securenet.com/API/Contracts\">\n");
			Encoder.V(xml, GetFieldName(36), GetFieldValue(36), true);
			Encoder.s(xml, GetFieldName(41), GetFieldValue(41));

			if (x(GetFieldValue(4)) > 0 || x(GetFieldValue(2)) > 0 || x(CardData.p()) > 0) {
				xml.E("<CARD>\n");
				Encoder.s(xml, GetFieldName(5), GetFieldValue(5));
				Encoder.s(xml, GetFieldName(4), GetFieldValue(4));
				Encoder.s(xml, GetFieldName(2), FormatExpirationDate(2));
				Encoder.s(xml, GetFieldName(9), GetFieldValue(9));
				Encoder.s(xml, GetFieldName(10), GetFieldValue(10));
				xml.E("</CARD>\n");
			}

			switch (ab()) {
				case 0 :
					Encoder.s(xml, "CODE", "0100");
					break;
				case 1 :
					Encoder.s(xml, "CODE", "0000");
					break;
				case 2:
					Encoder.s(xml, "CODE", "0200");
					break;
				case 4:
					Encoder.s(xml, "CODE", "0500");
					break;
				case 6:
					Encoder.s(xml, "CODE", "0300");
					break;
				case 3:
					Encoder.s(xml, "CODE", "0500");
					break;
				case 7:
					Encoder.s(xml, "CODE", "0400");
					break;
				case 5:
					Encoder.s(xml, "CODE", "0400");
					break;
			}

			Encoder.s(xml, GetFieldName(13), GetFieldValue(13));
			billing = new TextBuffer();
			shipping = new TextBuffer();

			Encoder.s(billing, GetFieldName(16), GetFieldValue(16));
			Encoder.s(billing, GetFieldName(18), GetFieldValue(18));
			Encoder.s(billing, GetFieldName(21), GetFieldValue(21));
			Encoder.s(billing, GetFieldName(22), GetFieldValue(22));
			Encoder.s(billing, GetFieldName(14), GetFieldValue(14));
			Encoder.s(billing, GetFieldName(15), GetFieldValue(15));
			Encoder.s(billing, GetFieldName(23), GetFieldValue(23));
			Encoder.s(billing, GetFieldName(19), GetFieldValue(19));
			Encoder.s(billing, GetFieldName(20), GetFieldValue(20));
			Encoder.s(xml, "CUSTOMER_BILL", billing.N());
			Encoder.s(shipping, GetFieldName(27), GetFieldValue(27));
			Encoder.s(shipping, GetFieldName(29), GetFieldValue(29));
			Encoder.s(shipping, GetFieldName(32), GetFieldValue(32));
			Encoder.s(shipping, GetFieldName(25), GetFieldValue(25));
			Encoder.s(shipping, GetFieldName(26), GetFieldValue(26));
			Encoder.s(shipping, GetFieldName(30), GetFieldValue(30));
			Encoder.s(shipping, GetFieldName(31), GetFieldValue(31));
			Encoder.s(xml, "CUSTOMER_SHIP", shipping.N());
			Encoder.s(xml, "DCI", "0");
			Encoder.s(xml, "INSTALLMENT_SEQUENCENUM", "0");
			Encoder.s(xml, GetFieldName(39), GetFieldValue(39));
			Encoder.s(xml, GetFieldName(40), GetFieldValue(40));

			if (x(F()) > 0) {
				Level3Data.ReadXml(F());
				xml.E("<LEVEL2>");
				Encoder.s(xml, GetLevel2FieldName(5), GetLevel2FieldValue(5));
				Encoder.s(xml, GetLevel2FieldName(6), GetLevel2FieldValue(6));
				Encoder.s(xml, GetLevel2FieldName(0), GetLevel2FieldValue(0));
				Encoder.s(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1));
				for (i = 0; i < Level3Data.GetSpecialCount(); i++) {
					Encoder.s(xml, Level3Data.GetSpecialName(i), Level3Data.GetSpecialValue(i));
				}
				xml.E("</LEVEL2>");
			}

			if (x(K()) > 0) {
				lineItems.LoadLevel3Xml(K());
				xml.E("<LEVEL3>");
				// products
				specialNames = new ValueList();
				specialValues = new ValueList();
				products = new TextBuffer();

				for (item = 0; item < lineItems.GetLineItemCount(); item++) {
					products.E("<LEVEL3PRODUCT>");
					Encoder.s(products, GetLevel3FieldName(1), GetLevel3FieldValue(item, 1));
					Encoder.s(products, GetLevel3FieldName(7), GetLevel3FieldValue(item, 7));
					Encoder.s(products, GetLevel3FieldName(8), GetLevel3FieldValue(item, 8));
					Encoder.s(products, GetLevel3FieldName(6), GetLevel3FieldValue(item, 6));
					Encoder.s(products, GetLevel3FieldName(2), GetLevel3FieldValue(item, 2));
					Encoder.s(products, GetLevel3FieldName(9), GetLevel3FieldValue(item, 9));
					Encoder.s(products, GetLevel3FieldName(0), GetLevel3FieldValue(item, 0));
					Encoder.s(products, GetLevel3FieldName(11), GetLevel3FieldValue(item, 11));
					Encoder.s(products, GetLevel3FieldName(12), GetLevel3FieldValue(item, 12));
					Encoder.s(products, GetLevel3FieldName(13), GetLevel3FieldValue(item, 13));
					Encoder.s(products, GetLevel3FieldName(4), GetLevel3FieldValue(item, 4));
					Encoder.s(products, GetLevel3FieldName(5), GetLevel3FieldValue(item, 5));
					specialNames.Clear(); specialValues.Clear();
					lineItems.FilterSpecialFields(item, specialNames, specialValues);
					for (i = 0; i < specialNames.GetCount(); i++) {
						Encoder.s(products, specialNames.GetItemText(i), specialValues.GetItemText(i));
					}
					
					products.E("</LEVEL3PRODUCT>");
				}
				Encoder.s(xml, "LEVEL3PRODUCTS", products.N());
				
				Encoder.s(xml, GetLevel2FieldName(3), GetLevel2FieldValue(3));
				Encoder.s(xml, GetLevel2FieldName(4), GetLevel2FieldValue(4));
				specialNames.Clear(); specialValues.Clear();
				lineItems.FilterSpecialFields(-1, specialNames, specialValues);
				for (i = 0; i < specialNames.GetCount(); i++) {
					Encoder.s(xml, specialNames.GetItemText(i), specialValues.GetItemText(i));
				}
				xml.E("</LEVEL3>");
			}

			xml.E("<MERCHANT_KEY>\n");
			Encoder.s(xml, "GROUPID", "0");
			Encoder.s(xml, GetFieldName(1), GetFieldValue(1));
			Encoder.s(xml, GetFieldName(0), GetFieldValue(0));
			xml.E("</MERCHANT_KEY>\n");
			Encoder.s(xml, "METHOD", "CC");

			mpi = new TextBuffer();
			Encoder.s(mpi, GetFieldName(47), GetFieldValue(47));
			Encoder.s(mpi, GetFieldName(45), GetFieldValue(45));
			Encoder.s(xml, "MPI", mpi.N());

			Encoder.V(xml, GetFieldName(38), GetFieldValue(38), true);
			Encoder.s(xml, "OVERRIDE_FROM", "0");
			Encoder.s(xml, GetFieldName(42), GetFieldValue(42));
			Encoder.s(xml, "RETAIL_LANENUM", "0");
			Encoder.s(xml, GetFieldName(44), GetFieldValue(44));
			Encoder.s(xml, "TOTAL_INSTALLMENTCOUNT", "0");
			Encoder.s(xml, "TRANSACTION_SERVICE", "0");
			xml.E("</TRANSACTION>");

			xA("text/xml");
			xU(xml.M());
			
			try {
				ExecuteRequest();
				AddPathSegment(response.GetData());
			} catch (CodedException) {
				parser = new MarkupParser(null, new object());
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				if (parser.HasNode("/HTML/BODY/P")) {
					parser.ValidatePath("/HTML/BODY/P");
					response.SetPin(parser.GetCurrentValue()); response.SetCardCode("3");
				}
			}

			if (response.CardCode.K("1")) {
				response.SetRoutingNumber("Approved"); response.SetPin("");
			} else if (response.CardCode.K("2")) {
				response.SetRoutingNumber("Declined");
			} else if (response.CardCode.K("3")) {
				response.SetRoutingNumber("Error / Invalid Data");
			}
			return result;
		}

		protected internal int BuildCreditCardRequest() {
			int result = 0;
			TextBuffer url;
			int index;

			if ( ab() == 3) { // REFUND
				CardData.J(); BillingAddressData.ClearFields();
				F("");
			} else if (ab() == 5 ) { // VOID
				CardData.J(); BillingAddressData.SetAddress(""); BillingAddressData.SetFirstName(""); BillingAddressData.SetLastName(""); BillingAddressData.SetFullName(""); BillingAddressData.SetZip("");
				F("");
			}
			AddRequestFields(true);
			if ( !((CardCore)CardData).J() ) {
				CardData.lD();
			}

			u("CardNumber", CardData.b());
			u("Expiration", CardData.lX());
			u("TrackData", CardData.p());
			AddLevel2Fields(true);
			
			if (x(F()) > 0) {
				if (Level3Data.GetTaxExempt() == 1) {
					u("TaxIndicator", "2");
				} else if (Level3Data.GetTaxExempt() == 2) {
					u("TaxIndicator", "1");
				}
			}

			url = new TextBuffer();
			url.w(GetMerchantId()); url.J();
			index = url.z("creditcard.asmx");
			if (index != -1) url.a(0, index);
			if (!url.N("/")) url.E("/");
			url.E("creditcard.asmx/");
			url.E(Delayed.GetItemText(ab()));
			base.SetMerchantId(url.N());
			ExecuteOrSend();
			ParseXmlFields(Queue, response.GetData(), "/[1]/");

			this.SetApprovedFlag();

			return result;
		}

		protected internal int BuildTransFirstRequest() {
			int result = 0;
			ValueList positions;

			if (ab() == 5 || ab() == 2) {
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(42), GetFieldValue(42));
				u(GetFieldName(44), GetFieldValue(44));
			} else {
				AddRequestFields(false);
				u("eCommerce", "Y");
			}
			if (b("https://web.cert.transfirst.com/elink/AuthPD.asp", GetMerchantId()) == 0) {
				switch (ab()) {
					case 2: // CAPTURE
						base.SetMerchantId("https://web.cert.transfirst.com/eLink/settlepd.asp");
						break;
					case 4: // CREDIT
						base.SetMerchantId("https://web.cert.transfirst.com/eLink/creditpd.asp");
						break;
					case 5: // VOID
						base.SetMerchantId("https://web.cert.transfirst.com/eLink/voidpd.asp");
						break;
				}
			} else if (b(Primary.N(), GetMerchantId()) == 0) {
				switch (ab()) {
					case 2: // CAPTURE
						base.SetMerchantId("https://epaysecure1.transfirst.com/eLink/settlepd.asp");
						break;
					case 4: // CREDIT
						base.SetMerchantId("https://epaysecure1.transfirst.com/eLink/creditpd.asp");
						break;
					case 5: // VOID
						base.SetMerchantId("https://epaysecure1.transfirst.com/eLink/voidpd.asp");
						break;
				}
			}

			ExecuteOrSend();

			positions = new ValueList();
			if (ab() == 2 || ab() == 4) {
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
			} else if (ab() == 5) {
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

		protected internal int BuildTransactionParameters() {
			int result = 0;
			int i;
			TextBuffer pin, purchaseLevel, name;
			int item, field;

			if (ab() == 5 || ab() == 2 || ab() == 3) {
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(35), GetFieldValue(35));
				u(GetFieldName(42), GetFieldValue(42));
				u(GetFieldName(36), GetFieldValue(36));
				if (ab() == 2) {
					u(GetFieldName(38), GetFieldValue(38));
				}
			} else if (ab() == 4 || ab() == 7) {
				u(GetFieldName(0), GetFieldValue(0));
				u(GetFieldName(1), GetFieldValue(1));
				u(GetFieldName(35), GetFieldValue(35));
				if (CardData.W() == 0) {
					u(GetFieldName(9), GetFieldValue(9));
				} else if (CardData.W() == 1 || CardData.W() == 6) {
					u(GetFieldName(10), GetFieldValue(10));
				} else {
					u(GetFieldName(4), GetFieldValue(4));
					u(GetFieldName(2), FormatExpirationDate(2));
					u(GetFieldName(5), GetFieldValue(5));
					u(GetFieldName(6), GetFieldValue(6));
				}
				u(GetFieldName(38), GetFieldValue(38));
				if (ab() == 7) {
					for (i = 13; i <= 24; i++) {
						if (b(GetFieldName(i), "NULL") != 0 && x(GetFieldValue(i)) > 0) {
							u(GetFieldName(i), GetFieldValue(i));
						}
					}
				} else {
					u(GetFieldName(36), GetFieldValue(36));
				}
			} else {
				AddRequestFields(false);
			}
			if (ab() == 0 || ab() == 1) {
				u("partialauth", GetFieldValue(43));
			}
			if (x(GetFieldValue(11)) > 0 && x(GetFieldValue(12)) > 0) {
				pin = new TextBuffer();
				pin.w(GetFieldValue(11)); pin.E(GetFieldValue(12));
				u("pin", pin.N());
			}
			AddLevel2Fields(false);

			purchaseLevel = new TextBuffer();
			if (x(F()) > 0) {
				if (Level3Data.GetTaxExempt() == 1) {
					u("taxidentifier", "taxexempt");
				} else if (Level3Data.GetTaxExempt() == 2) {
					u("taxidentifier", "localsales");
				}
				purchaseLevel.w("2");
			}
			if (itemsBuffer.F() > 0) {
				purchaseLevel.w("3");
				name = new TextBuffer();
				lineItems.LoadLevel3Xml(itemsBuffer.N());
				for (item = 0; item < lineItems.GetLineItemCount(); item++) {
					for (field = 0; field < History.GetCount(); field++) {
						if (x(GetLevel3FieldValue(item, field)) > 0) {
							name.w(GetLevel3FieldName(field)); name.p(item + 1);
							if (field == 10) {
								u(name.N(), b(GetLevel3FieldValue(item, field), "True") == 0? "localsales":"taxexempt");
							} else {
								u(name.N(), GetLevel3FieldValue(item, field));
							}
						}
					}
				}
			}
			if (purchaseLevel.F() > 0) {
				u("purchaselevel", purchaseLevel.N());
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();
			return result;
		}
	}
}
