using System;
using System.Text;
using System.Security.Cryptography;
using System.Runtime.CompilerServices;

namespace PaymentGateway {
	internal partial class CreditCardGateway : GatewayFieldConfigurator {

		protected internal int VerifyCardCode() {
			int r= 0;
			AddRequestFields(true);
			AddLevel2Fields(true);

			if (CardData.l() == 2) {
				u("codeIllegible","true");
				u("noCodeOnCard","false");
			}
			else if (CardData.l() == 3) {
				u("codeIllegible","false");
				u("noCodeOnCard","true");
			}
			else {
				u("codeIllegible","false");
				u("noCodeOnCard","false");
			}

			TextBuffer pc = new TextBuffer();
			pc.w(GetMerchantId());
			if (pc.N("gateway.asmx")) pc.E("/");
			if (pc.N("/")) pc.E(ServiceNames.N(ab()));
			base.SetMerchantId(pc.N());
			ExecuteOrSend();
			TextBuffer pd = new TextBuffer();
			pd.w(response.GetData());
			pd.w(BufferUtil.U(9,pd.N()));
			int p8 = pd.z("<string");
			if (p8 != -1) { //we have a valid message
				try {
					MarkupParser o8 = new MarkupParser(null,new object());
					o8.Restart();
					o8.SetBuildTree(true);
					o8.WriteString(pd.N());
					o8.ValidatePath("/string/Response/Code");
					OnFieldParsed(0,o8.GetCurrentValue());
					if (b(response.GetCardCode(),"856") == 0) response.SetSwiped(true);
					o8.ValidatePath("/string/Response/Message");
					OnFieldParsed(1,o8.GetCurrentValue());
				}
				catch (CodedException p6) {

				}
			}
			else AddPathSegment(pd.N());

			SetApprovedFlag();
			return r;
		}

		protected internal int BuildSoapEnvelope() {
			int r = 0;
			TextBuffer p1 = new TextBuffer();
			TextBuffer p2 = new TextBuffer();
			TextBuffer p3 = new TextBuffer();

			p2.w("http://payment.services.adyen.com");
			p3.w("http://common.services.adyen.com");

			p1.E("<?xml version=\"1.0\"?>\r\n");
			p1.E("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\" \r\n");
			p1.E("               xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" \r\n ");
			p1.E("               xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">\r\n");
			p1.E("  <soap:Body>\r\n");
			p1.E("<"+GetFieldValue(35));
			p1.E(" "+p2.N());
			p1.E("\">\r\n");

			switch (ab()) {
				case 0:
				case 1: 
					p1.E("    <ns1:paymentRequest>\r\n");
					if (base.x(this.Q()) > 0){
						p1.E("      <amount xmlns=\"http://payment.services.adyen.com\">\r\n");
						AddField(p1,GetFieldName(37),GetFieldValue(37),p3.N());
						AddField(p1,GetFieldName(36),GetFieldValue(36),p3.N());
						p1.E("      </amount>\r\n");
					}
					p1.E("      <card xmlns=\"http://payment.services.adyen.com\">\r\n");
					Encoder.s(p1,GetFieldName(5),GetFieldValue(5));
					Encoder.s(p1,GetFieldName(2),GetFieldValue(2));
					Encoder.s(p1,GetFieldName(3),FormatExpirationDate(3));
					Encoder.s(p1,GetFieldName(7),GetFieldValue(7));
					Encoder.s(p1,GetFieldName(4),GetFieldValue(4));
					if (base.x(BillingAddressData.GetAddress()) > 0 || base.x(BillingAddressData.GetCity()) > 0 || base.x(BillingAddressData.GetState()) > 0 || base.x(BillingAddressData.GetZip()) > 0 || base.x(BillingAddressData.GetCountry()) > 0) {
						p1.E("\r\n<billingAddress xmlns=\""+p2.N()+"\">\r\n");
						AddField(p1,GetFieldName(18),GetFieldValue(18),p3.N());
						if (base.x(BillingAddressData.GetAddress2()) > 0) {
							AddField(p1,GetFieldName(16),GetFieldValue(16),p3.N());
							AddField(p1,GetFieldName(17),GetFieldValue(17),p3.N());
						}
						else{
							int p0 = H(GetFieldValue(16));
							TextBuffer pz = new TextBuffer();
							TextBuffer py = new TextBuffer();
							py.w(GetFieldValue(16));
							int px = py.tE(' ');
							if (px != -1){
								pz.w(GetFieldValue(16));
								pz.s(px+1);
							}
							if (p0 == 0)
								AddField(p1,GetFieldName(16),GetFieldValue(16),p3.N());
							else {
								py.s();
								py.p(p0);
								AddField(p1,GetFieldName(16),pz.N(),p3.N());
								AddField(p1,GetFieldName(17),py.N(),p3.N());
							}
						}
						AddField(p1,GetFieldName(19),GetFieldValue(19),p3.N());
						AddField(p1,GetFieldName(20),GetFieldValue(20),p3.N());
						AddField(p1,GetFieldName(21),GetFieldValue(21),p3.N());
						p1.E("</billingAddress>\r\n");
					}
					//need to put these after the optional billingAddress to conform to the schema
					p1.E("      </card>\r\n");
					AddField(p1,"merchantAccount",GetTerminalId(),p2.N());
					AddField(p1,GetFieldName(40),GetFieldValue(40),p2.N());
					AddField(p1,GetFieldName(22),GetFieldValue(22),p2.N());
					AddField(p1,GetFieldName(13),GetFieldValue(13),p2.N());
					switch (Ms()) {
						case 0:
						AddField(p1,"shopperInteraction","Ecommerce",p2.N());
						break;
						case 1:
						AddField(p1,"shopperInteraction","ContAuth",p2.N());
						break;
						case 2:
						AddField(p1,"shopperInteraction","POS",p2.N());
						break;
						case 3:
						AddField(p1,"shopperInteraction","Moto",p2.N());
						break;
					}
					p1.E("</ns1:paymentRequest>\r\n");
					break;
				case 2:
				case 3:
				case 5:
					if (ab() == 5) this.SetCurrencyCode("");
					p1.E("<ns1:modificationRequest>\r\n");
					AddField(p1,"merchantAccount",GetTerminalId(),p2.N());
					if (base.x(this.Q()) > 0) {
						p1.E("<modificationAmount xmlns=\"" + p2.N() + "\">\r\n");
						AddField(p1,GetFieldName(37),GetFieldValue(37),p3.N());
						AddField(p1,GetFieldName(36),GetFieldValue(36),p3.N());
						p1.E("</modificationAmount>\r\n");
					}
					AddField(p1,GetFieldName(42),GetFieldValue(42),p2.N());
					p1.E("</ns1:modificationRequest>\r\n");
					break;
				default :
					throw new CodedException(511,"Invalid transaction type for this gateway.");
			} 

  
			p1.E("    </"+GetFieldValue(35));
			p1.E(">\r\n");

			p1.E("  </soap:Body>\r\n");
			p1.E("</soap:Envelope>\r\n");
			xA("application/soap+xml");
			xU(p1.M());
			xQ(GetSecretKey());
			xz(GetTerminalCode());
				
			try {ExecuteRequest();} catch(CodedException mr){}

			ProcessAdditionalData(response.GetData());
			return r;
		}

		private int AddField(TextBuffer p1, String p0, String pz, String py) {
			int r = 0;			
			if (base.x(pz) == 0) return 0;
			p1.E("<"+p0);
			p1.E(" "+py);
			p1.E("\">");
			p1.E(pz);
			p1.E("</"+p0);
			p1.E(">\r\n");
			return r;
		}

		private int ProcessAdditionalData(String p8){
			int r = 0;
			AddPathSegment(p8);
			MarkupParser o8;
			
			if (base.x(response.GetCardCode()) == 0 && base.x(response.GetBank()) > 0) {
				response.SetCardCode(response.GetBank());
				response.SetBank("");
			}
			
			SetApprovedFlag();
			
			//Get the AvsResult, CvcResult and RefusalReasonRaw if they exist in the additionalData field.
			o8 = new MarkupParser(null,new object());
			try {
				o8.ResetParser();
				o8.SetBuildTree(true);
				o8.WriteString(p8);
				o8.ValidatePath("/Envelope/Body/[1]/[1]/additionalData");
				int pq = o8.GetCurrentLength();
				for(int p9=1 ;p9<= pq; p9++) {
					TextBuffer pp = new TextBuffer();
					TextBuffer pn = new TextBuffer();
					TextBuffer pl = new TextBuffer();
					pp.w("/Envelope/Body/[1]/[1]/additionalData/["); pp.p(p9); pp.E("]/key");
					o8.ValidatePath(pp.N());
					pn.w(o8.GetCurrentValue());
					o8.ValidatePath("../value");
					pl.w(o8.GetCurrentValue());
					if (pn.d("avsResult")) response.SetCardholderName(pl.N());
					else if (pn.d("cvcResult")) response.SetZipCode(pl.N());
					else if (pn.d("refusalReasonRaw")) response.SetPin(pl.N());
				}
			}
			catch (CodedException mr) {
			}
			return r;
		}		

		protected internal int PrepareHashedRequest() {
			int r= 0;

			if (ab() == 5) {
				this.SetCurrencyCode("");
			}
			else if ((ab() == 1 || ab() == 0) && base.x(Z()) > 0) {
				CardData.J();		
				u("x_opaque_data_descriptor", (base.x(Nv()) > 0) ? Nv() : "COMMON.APPLE.INAPP.PAYMENT");
				u("x_opaque_data_value", Z());
			}

			AddRequestFields(false);
			if (cardPresent) {
				u("x_market_type", "2");
				u("x_device_type",(base.x(aO()) > 0) ? aO() : "4");
			}

			AddLevel2Fields(false);

			if (itemsBuffer.F() > 0) {
				lineItems.LoadLevel3Xml(itemsBuffer.N());
				for (int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
					TextBuffer pa = new TextBuffer();
					TextBuffer pf = new TextBuffer();
					pf.E(lineItems.GetProductCode(p9));	//ID
					pf.E("<|>");
					pf.E(lineItems.GetName(p9));		//Name
					pf.E("<|>");
					pf.E(lineItems.GetDescription(p9));		//Description
					pf.E("<|>");
					pa.s();
					pa.p(lineItems.GetQuantity(p9));			//Qty
					pf.E(pa.N());
					pf.E("<|>");
					pf.E(lineItems.GetUnitCost(p9));		//UnitPrice
					pf.E("<|>");
					pf.E(BuildLevel2Flag(lineItems.IsTaxable(p9)));	//TaxExempt
					u("x_line_item",pf.N());
				}
			}

			ExecuteOrSend();
			char pc = ',';
			for (int p9 = 0; p9 < ResponseKeys.o(); p9++) {
				if (b("x_delim_char", ResponseKeys.N(p9)) == 0) {
					TextBuffer pa = new TextBuffer();
					pa.w(app.N(p9));
					pc = pa.ti(0);
				}
			}
			if (pc == '\0') pc = ',';
			AddCharField(response.GetData(), pc, true);

			if (base.x(GetHashSecret()) > 0) {
				HashBuilder pg = new HashBuilder();
				pg.w(GetHashSecret());
				pg.E(GetSecretKey());
				pg.E(response.GetAccountNumber());
				pg.E(this.Q());
				pg.A();
				pg.T();
				if (b(pg.N(), FormKeys.N(37)) != 0) throw new CodedException(542, "Hash data returned from server differs from computed hash. (Use Config method to add HASHVALUE).");
			}

			return r;
		}

		protected internal int CreateCustomerProfileTransaction() {
			int r = 0;
			TextBuffer p2 = new TextBuffer();
			TextBuffer p3 = new TextBuffer();
			Level3Data.Reset();

			if (base.x(this.F()) > 0) {
				 Level3Data.ReadXml(this.F());
			}


			p2.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n");
			p2.E("<createCustomerProfileTransactionRequest xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");
			p2.E("<merchantAuthentication>\n");
			Encoder.s(p2,GetFieldName(0),GetFieldValue(0));			//MerchantLogin
			Encoder.s(p2,GetFieldName(1),GetFieldValue(1));			//MerchantPassword
			p2.E("\n</merchantAuthentication>\n");

			Encoder.s(p2,GetFieldName(38),GetFieldValue(38));			//Session

			p2.E("\n<transaction>\n");
			
			p2.E("<"+GetFieldValue(35));			//RequestType
			p2.E(">\n");

			if (ab() != 5) {
				Encoder.s(p2,GetFieldName(36),GetFieldValue(36));			//Amount

				p3.s();
				Encoder.s(p3,GetLevel2FieldName(1),GetLevel2FieldValue(1));			//Amount
				Encoder.s(p3,"name",Level3Data.FindSpecialValue("tax_name"));			//Name
				Encoder.s(p3,"description",Level3Data.FindSpecialValue("tax_description"));			//Description
				Encoder.s(p2,"tax",p3.N());
				p3.s();

				Encoder.s(p3,GetLevel2FieldName(6),GetLevel2FieldValue(6));			//Amount
				Encoder.s(p3,"name",Level3Data.FindSpecialValue("shipping_name"));			//Name
				Encoder.s(p3,"description",Level3Data.FindSpecialValue("shipping_description"));			//Description
				Encoder.s(p2,"shipping",p3.N());
				p3.s();

				Encoder.s(p3,GetLevel2FieldName(5),GetLevel2FieldValue(5));			//Amount
				Encoder.s(p3,"name",Level3Data.FindSpecialValue("duty_name"));			//Name
				Encoder.s(p3,"description",Level3Data.FindSpecialValue("duty_description"));			//Description
				Encoder.s(p2,"duty",p3.N());

				if (itemsBuffer.F() > 0) {
					lineItems.LoadLevel3Xml(itemsBuffer.N());
					for(int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
						p2.E("\n<lineItems>\n");
						Encoder.s(p2,GetLevel3FieldName(6),GetLevel3FieldValue(p9,6));			//ID
						Encoder.s(p2,GetLevel3FieldName(2),GetLevel3FieldValue(p9,2));			//Name
						Encoder.s(p2,GetLevel3FieldName(3),GetLevel3FieldValue(p9,3));			//Description
						Encoder.s(p2,GetLevel3FieldName(0),GetLevel3FieldValue(p9,0));			//Qty
						Encoder.s(p2,GetLevel3FieldName(5),GetLevel3FieldValue(p9,5));			//UnitPrice
						Encoder.s(p2,GetLevel3FieldName(10),GetLevel3FieldValue(p9,10));			//Taxable

						p2.E("\n</lineItems>\n");
					}
				}
			}


			Encoder.s(p2,"customerProfileId",NC());							//CustomerProfileId
			Encoder.s(p2,"customerPaymentProfileId",Nr());					//CustomerPaymentProfileId
			Encoder.s(p2,"customerShippingAddressId",ND());					//CustomerShippingAddressId

			if (ab() == 2 || ab() == 5) {
				Encoder.s(p2,GetFieldName(42),GetFieldValue(42));			//TransId
			}
			else {
				p3.s();
				Encoder.s(p3,GetFieldName(40),GetFieldValue(40));			//InvoiceNumber
				Encoder.s(p3,GetFieldName(39),GetFieldValue(39));			//Description
				Encoder.s(p3,GetLevel2FieldName(0),GetLevel2FieldValue(0));			//PurchaseOrderNumber
				Encoder.s(p2,"order",p3.N());

				if (ab() == 3) {
					Encoder.s(p2,GetFieldName(42),GetFieldValue(42));			//TransId
				}
				else {
					Encoder.s(p2,GetLevel2FieldName(2),GetLevel2FieldValue(2));			//Installment
					Encoder.s(p2,"recurringBilling",FindResponseValue("recurringBilling"));			//RecurringBilling
					Encoder.s(p2,GetFieldName(5),GetFieldValue(5));
				}
			}


			if (ab() == 6) {
				Encoder.s(p2,GetFieldName(41),GetFieldValue(41));			//Approval code
			}

			p2.E("\n</"+GetFieldValue(35));			//RequestType
			p2.E(">\n");

			p2.E("</transaction>\n");
			p2.E("</createCustomerProfileTransactionRequest>");

			xA("text/xml");

			xU(p2.M());

			MarkupParser o8 = new MarkupParser(null,new object());
			p3.s();
			try {
				ExecuteRequest();
				o8.SetBuildTree(true);
				o8.WriteString(response.GetData());

				o8.ValidatePath("/createCustomerProfileTransactionResponse/directResponse");
				p3.w(o8.GetCurrentValue());

				AddCharField(p3.N(),',',true);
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

				if (p1.ErrorCode() != 207)
					throw p1;
			}

			return r;
		}

		protected internal int BuildCreateTransactionRequest() {
			int r = 0;
			
			Encoder.M(true);

			if (base.x(GetFieldValue(0)) == 0) throw new CodedException(511,"Authorize.Net requires the MerchantLogin property to be specified.");
			if (base.x(GetFieldValue(1)) == 0) throw new CodedException(511,"Authorize.Net requires the MerchantPassword property to be specified.");

			TextBuffer p2 = new TextBuffer();
			TextBuffer p3 = new TextBuffer();

			p2.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>\r\n");
			p2.E("<createTransactionRequest xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");
			p2.E("<merchantAuthentication>\n");
			Encoder.s(p2,GetFieldName(0),GetFieldValue(0));			//MerchantLogin
			Encoder.s(p2,GetFieldName(1),GetFieldValue(1));			//MerchantPassword
			p2.E("</merchantAuthentication>\n");

			Encoder.s(p2,GetFieldName(38),GetFieldValue(38));			//Session

			p2.E("<transactionRequest>\n");
			
			Encoder.s(p2,GetFieldName(35),GetFieldValue(35));			//RequestType

			if (ab() != 5) {
				Encoder.s(p2,GetFieldName(36),GetFieldValue(36));			//Amount

				switch (ab()) {
					case 7 : 
						if (cardPresent) throw new CodedException(511,"This method does not apply to Retail (Card Present) transactions.");
				        if (E(Q(),"0.00") != 0) throw new CodedException(511,"Transaction amount should be set to '0.00' when calling AVSOnly.");	
						p2.E("<payment>\n");
						p3.s();
						Encoder.s(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
						Encoder.s(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
						Encoder.s(p2,"creditCard",p3.N());
						p2.E("</payment>\n");

						p2.E("<billTo>\n");
						Encoder.s(p2,GetFieldName(16),GetFieldValue(16));
						Encoder.s(p2,GetFieldName(20),GetFieldValue(20));
						p2.E("</billTo>\n");
						break;
					case 3 :
					case 4 :
						p2.E("<payment>\n");
						if (cardPresent) {
							p2.E("<trackData>\n");
							if (CardData.lE())
								Encoder.s(p2,GetFieldName(9),GetFieldValue(9));			//Track1 Data
							else if (CardData.ll())
								Encoder.s(p2,GetFieldName(10),GetFieldValue(10));			//Track2 Data
							p2.E("</trackData>\n");
						}
						else {
							p3.s();
							Encoder.s(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
							Encoder.s(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
							Encoder.s(p2,"creditCard",p3.N());
						}
						p2.E("</payment>\n");
						if (this.ab() == 3)
							Encoder.s(p2,GetFieldName(42),GetFieldValue(42));			//TransId
						break;
					case 2:
						if (splitTenderBuffer.F() > 0)
							Encoder.s(p2,"splitTenderId",NO());			//SplitTenderId
						else
							Encoder.s(p2,GetFieldName(42),GetFieldValue(42));			//TransId
						p3.s();
						Encoder.s(p3,GetFieldName(40),GetFieldValue(40));   //InvoiceNumber	
						Encoder.s(p3,GetFieldName(39),GetFieldValue(39));   //Description
						Encoder.s(p2,"order",p3.N());
						break;

					case 6 :
						p2.E("<payment>\n");
						if (cardPresent) {
							p2.E("<trackData>\n");
							if (CardData.lE())
								Encoder.s(p2,GetFieldName(9),GetFieldValue(9));			//Track1 Data
							else if (CardData.ll())
								Encoder.s(p2,GetFieldName(10),GetFieldValue(10));			//Track2 Data
							p2.E("</trackData>\n");
						}
						else {
							p3.s();
							Encoder.s(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
							Encoder.s(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
							Encoder.s(p2,"creditCard",p3.N());
						}
						p2.E("</payment>\n");

						Encoder.s(p2,GetFieldName(41),GetFieldValue(41));			//Approval Code	

						p3.s();
						Encoder.s(p3,GetFieldName(40),GetFieldValue(40));			//InvoiceNumber	
						Encoder.s(p3,GetFieldName(39),GetFieldValue(39));			//Description
						Encoder.s(p2,"order",p3.N());
						break;

					case 0:
					case 1:
						p2.E("<payment>\n");
						if (cardPresent) {
							p2.E("<trackData>\n");
							if (CardData.lE())
								Encoder.s(p2,GetFieldName(9),GetFieldValue(9));			//Track1 Data
							else if (CardData.ll())
								Encoder.s(p2,GetFieldName(10),GetFieldValue(10));			//Track2 Data
							p2.E("</trackData>\n");
						}
						else {
							p3.s();
							Encoder.s(p3,GetFieldName(4),GetFieldValue(4));			//CardNumber
							Encoder.s(p3,GetFieldName(2),FormatExpirationDate(2));			//ExpDate
							Encoder.s(p3,GetFieldName(5),GetFieldValue(5));			//CardCode
							Encoder.s(p2,"creditCard",p3.N());
						}
						p2.E("</payment>\n");
						if (splitTenderBuffer.F() > 0)
							Encoder.s(p2,"splitTenderId",NO());			//SplitTenderId
						p3.s();
						Encoder.s(p3,GetFieldName(40),GetFieldValue(40));   //InvoiceNumber	
						Encoder.s(p3,GetFieldName(39),GetFieldValue(39));   //Description
						Encoder.s(p2,"order",p3.N());

						if (base.x(this.K()) > 0) {
							lineItems.LoadLevel3Xml(this.K());
							TextBuffer p0;
							p2.E("<lineItems>\n");
							for(int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
								p0 = new TextBuffer();
								Encoder.s(p0,GetLevel3FieldName(6),GetLevel3FieldValue(p9,6));			//ID
								Encoder.s(p0,GetLevel3FieldName(2),GetLevel3FieldValue(p9,2));			//Name
								Encoder.s(p0,GetLevel3FieldName(3),GetLevel3FieldValue(p9,3));			//Description
								Encoder.s(p0,GetLevel3FieldName(0),GetLevel3FieldValue(p9,0));			//Qty
								Encoder.s(p0,GetLevel3FieldName(5),GetLevel3FieldValue(p9,5));			//UnitPrice
								Encoder.s(p2,"lineItem",p0.N());
							}
							p2.E("</lineItems>\n");
						}

						TextBuffer p5 = new TextBuffer();

						if (base.x(this.F()) > 0) {
							Level3Data.ReadXml(this.F());
							p5.s();
							Encoder.s(p5,GetLevel2FieldName(1),GetLevel2FieldValue(1));			//Tax
							Encoder.s(p2,"tax",p5.N());
							p5.s();
							Encoder.s(p5,GetLevel2FieldName(5),GetLevel2FieldValue(5));			//Duty
							Encoder.s(p2,"duty",p5.N());
							p5.s();
							Encoder.s(p5,GetLevel2FieldName(6),GetLevel2FieldValue(6));			//Shipping		 
							Encoder.s(p2,"shipping",p5.N());
							Encoder.s(p2,GetLevel2FieldName(2),GetLevel2FieldValue(2));			//Installment
							Encoder.s(p2,GetLevel2FieldName(0),GetLevel2FieldValue(0));			//PurchaseOrderNumber
						}					

						p3.s();
						Encoder.s(p3,GetFieldName(13),GetFieldValue(13));			//Email
						Encoder.s(p3,GetFieldName(22),GetFieldValue(22));			//EmailReceipt
						Encoder.s(p2,"customer",p3.N());

						p3.s();
						Encoder.s(p3,GetFieldName(14),GetFieldValue(14));
						Encoder.s(p3,GetFieldName(15),GetFieldValue(15));
						Encoder.s(p3,GetFieldName(16),GetFieldValue(16));
						Encoder.s(p3,GetFieldName(18),GetFieldValue(18));
						Encoder.s(p3,GetFieldName(19),GetFieldValue(19));
						Encoder.s(p3,GetFieldName(20),GetFieldValue(20));
						Encoder.s(p3,GetFieldName(21),GetFieldValue(21));
						Encoder.s(p3,GetFieldName(23),GetFieldValue(23));
						Encoder.s(p3,GetFieldName(24),GetFieldValue(24));
						Encoder.s(p2,"billTo",p3.N());

						p3.s();
						Encoder.s(p3,GetFieldName(25),GetFieldValue(25));
						Encoder.s(p3,GetFieldName(26),GetFieldValue(26));
						Encoder.s(p3,GetFieldName(27),GetFieldValue(27));
						Encoder.s(p3,GetFieldName(29),GetFieldValue(29));
						Encoder.s(p3,GetFieldName(30),GetFieldValue(30));
						Encoder.s(p3,GetFieldName(31),GetFieldValue(31));
						Encoder.s(p3,GetFieldName(32),GetFieldValue(32));
						
						Encoder.s(p2,"shipTo",p3.N());
						break;
				}
			}
			else {
				if (splitTenderBuffer.F() > 0)
					Encoder.s(p2,"splitTenderId",NO());			//SplitTenderId
				else 
					Encoder.s(p2,GetFieldName(42),GetFieldValue(42));			//TransId
			}

			if (cardPresent) {
				p3.s();
				Encoder.s(p3,"marketType","2");
				Encoder.s(p3,"deviceType",(base.x(aO()) > 0) ? aO() : "4");

				Encoder.s(p2,"retail",p3.N());
			}

			p2.E("<transactionSettings>\n");			

			p3.s();
			Encoder.s(p3,"settingName",GetFieldName(43));
			Encoder.s(p3,"settingValue",GetFieldValue(43));
			Encoder.s(p2,"setting",p3.N());

			p3.s();
			Encoder.s(p3,"settingName",GetFieldName(44));
			Encoder.s(p3,"settingValue",GetFieldValue(44));
			Encoder.s(p2,"setting",p3.N());

			p2.E("</transactionSettings>\n");			
			p2.E("<userFields>\n");			
			for (int p9 = 0; p9 < ResponseKeys.o(); p9++) {
				p3.s();
				Encoder.s(p3,"name",this.GetResponseKey(p9));
				Encoder.s(p3,"value",this.GetResponseValue(p9));
				Encoder.s(p2,"userField",p3.N());
			}
			p2.E("</userFields>\n");			

			p2.E("</transactionRequest>\n");
			p2.E("</createTransactionRequest>");
			
			xA("text/xml");		
			xU(p2.M());
			ExecuteRequest();

			AddPathSegment(response.GetData());

			try { CF(GetProperty("/createTransactionResponse/transactionResponse/splitTenderId")); } catch (System.Exception p4) {}

			return r;
		}

		

		protected internal int SubmitCapture() {
			int r = 0;

			AddRequestFields(false);
			AddLevel2Fields(false);

			if (itemsBuffer.F() > 0) {
				TextBuffer p3 = new TextBuffer();
				p3.s();
				u((ab() == 4) ? "ccCreditService_purchasingLevel" : "ccCaptureService_purchasingLevel", "3");
				lineItems.LoadLevel3Xml(itemsBuffer.N());
				for (int p9 = 0; p9 < lineItems.GetLineItemCount(); p9++) {
					for (int p8 = 0; p8 < base.History.o(); p8++) {
						if (base.x(GetLevel3FieldValue(p9,p8)) > 0) {
							p3.w(GetLevel3FieldName(p8));
							p3.p(p9 + 1);
							u(p3.N(),GetLevel3FieldValue(p9,p8));
						}
					}
				}
				for (int p9 = 0; p9 < lineItems.GetSpecialFieldCount(); p9++) {
					u(lineItems.GetSpecialFieldName(p9), lineItems.GetSpecialFieldValue(p9));
				}
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();
			
			return r;
		}

		protected internal int SubmitCardTender() {
			int r = 0;

			AddRequestFields(false);
			u("tender_type","CARD");
			AddLevel2Fields(false);

			try{ExecuteOrSend();}catch(CodedException mr){}

			AddNameValue(response.GetData());
			response.WriteFields();
			return r;
		}

		protected internal int ProcessDebit() {
			int r = 0;
			TextBuffer p9 = new TextBuffer();
			p9.w(FindResponseValue("PAYMENT_TYPE"));

			if (base.x(GetFieldValue(12)) > 0 || base.x(GetFieldValue(11)) > 0) {
				this.SetParameter("PAYMENT_TYPE","DEBIT");
				LoadParameters(ParameterList);
			}

			if (CardData.lE()) {
				if (((CardCore)CardData).r()) {
					//ENCRYPTED
					u("TRACK1_ENC",GetFieldValue(9));
					u("TRACK1_EDL",aD());
					u("KSN",ar());
				}
				else {
					//UNENCRYPTED
					u("SWIPE",GetFieldValue(9));
				}
			}
			else if (CardData.ll()) {
				if (((CardCore)CardData).r()) {
					//ENCRYPTED
					u("TRACK2_ENC",GetFieldValue(10));
					u("TRACK2_EDL",aD());
					u("KSN",ar());
				}
				else {
					//UNENCRYPTED
					u("TRACK2",GetFieldValue(10));
				}
			}

			AddRequestFields(false);
			AddLevel2Fields(false);

			HashBuilder pe = new HashBuilder();
			pe.E(GetFieldValue(1));
			pe.E(GetFieldValue(0));
			pe.E(GetFieldValue(35));
			pe.E(GetFieldValue(36));
			pe.E(GetFieldValue(42));
			pe.E(GetFieldValue(14));
			pe.E(GetFieldValue(4));
			pe.A();
			pe.T();
			pe.Y();
			u("TAMPER_PROOF_SEAL",pe.N());

			if (base.x(GetTerminalId()) > 0) {
				u("USER_ID",GetTerminalId());
			}
			
			this.SetParameter("PAYMENT_TYPE",p9.N());
			try{ExecuteOrSend();}catch(CodedException mr){}
			CompleteDebit(response.GetData());
			
			return r;
		}

		private int CompleteDebit(String p9) {
			int r = 0;

			AddNameValue(response.GetData());
			response.WriteFields();	
			
			if (E(response.GetCardCode(),"1") != 0) {
				response.SetPin(response.GetRoutingNumber());	
				response.SetTrack2(response.GetCardCode());
			}

			return r;
		}

		protected internal int SubmitTaxExemptTransaction() {
			int r = 0;
			if (ab() == 3 || ab() == 5 || ab() == 2) {
				CardData.J();
				BillingAddressData.ClearFields();
				Config.Reset();
				this.F("");
				if(ab() != 2) this.x("");
			}

			AddRequestFields(false);
			AddLevel2Fields(false);
			if (Level3Data.GetTaxExempt() == 1) {
				u("taxexempt",BuildLevel2Flag(true));			
			}
			this.ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();

			

			return r;
		}
	}
}
